// Stand-in back-end (see Program.cs): the error feedback and telemetry services. What they are
// sent is kept in data/records/.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.ServiceModel;
using SelnoTix.Foundation.ASWebServices.ErrorFeedbackServiceReference;
using SelnoTix.Foundation.ASWebServices.TelemetryServiceReference;

namespace ASWebServicesStandIn
{
    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, ConcurrencyMode = ConcurrencyMode.Multiple)]
    public class ErrorFeedbackStandIn : IErrorFeedback
    {
        private readonly object m_Lock = new object();
        private readonly DataFiles m_Data;

        public ErrorFeedbackStandIn(DataFiles data)
        {
            m_Data = data;
        }

        public void SendErrorDBWithApplicationName(string userName, string ppsName, string machineName, string subject, string message, string applicationName)
        {
            m_Data.Record("errors", 0, userName, ppsName, machineName, subject, Escape(message), applicationName);
        }

        /// <summary>
        /// A new error record; its id is one more than the records kept so far.
        /// </summary>
        public long GetErrorId(string userName, string accountName, string machineName, string subject, string errorText, string product)
        {
            lock (m_Lock)
            {
                long errorId = m_Data.Records("errors").Count + 1;
                m_Data.Record("errors", errorId, userName, accountName, machineName, subject, Escape(errorText), product);
                return errorId;
            }
        }

        public void SendErrorFile(long errorId, string base64Chunk)
        {
            KnownError(errorId);
            using (var stream = new FileStream(PartPath(errorId), FileMode.Append))
            {
                byte[] bytes = Convert.FromBase64String(base64Chunk);
                stream.Write(bytes, 0, bytes.Length);
            }
        }

        /// <summary>
        /// Keeps the chunks received for the error as records/errorfile_&lt;id&gt;_&lt;fileName&gt;; false
        /// when none came.
        /// </summary>
        public bool SaveErrorFileToDatabase(long errorId, string fileName)
        {
            KnownError(errorId);
            if (!File.Exists(PartPath(errorId)))
                return false;

            File.Copy(PartPath(errorId), m_Data.RecordPath("errorfile_" + errorId + "_" + Path.GetFileName(fileName)), true);
            File.Delete(PartPath(errorId));
            return true;
        }

        private void KnownError(long errorId)
        {
            if (!m_Data.Records("errors").Any(r => r[0] == errorId.ToString()))
                throw new FaultException("No error record " + errorId + ".");
        }

        private string PartPath(long errorId) => m_Data.RecordPath("errorfile_" + errorId + ".part");

        private static string Escape(string text) => (text ?? string.Empty).Replace("\r", " ").Replace("\n", " ").Replace(";", ",");
    }

    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, ConcurrencyMode = ConcurrencyMode.Multiple)]
    public class TelemetryStandIn : ITelemetry
    {
        private readonly DataFiles m_Data;

        public TelemetryStandIn(DataFiles data)
        {
            m_Data = data;
        }

        public void TrackEvent(string userName, string accountName, string name, Dictionary<string, string> parameters)
        {
            string values = parameters == null ? string.Empty : string.Join(",", parameters.Select(p => p.Key + "=" + p.Value));
            m_Data.Record("telemetry", "event", userName, accountName, name, values);
        }

        public void TrackException(string userName, string accountName, string exceptionType, string message, string stackTrace)
        {
            m_Data.Record("telemetry", "exception", userName, accountName, exceptionType, (message ?? string.Empty).Replace(";", ","));
        }

        public void StartTimeSequence(Guid sequenceId, string name, string userName)
        {
            m_Data.Record("telemetry", "sequence-start", userName, sequenceId, name, DateTime.UtcNow.ToString("o"));
        }

        public void TrackTimeSequence(Guid sequenceId, string name, string userName, DateTime dateTime)
        {
            if (!m_Data.Records("telemetry").Any(r => r[0] == "sequence-start" && r[2] == sequenceId.ToString()))
                throw new FaultException("Time sequence " + sequenceId + " was not started.");

            m_Data.Record("telemetry", "sequence-tick", userName, sequenceId, name, dateTime.ToString("o"));
        }

        public void StopTimeSequence(Guid sequenceId)
        {
            m_Data.Record("telemetry", "sequence-stop", string.Empty, sequenceId, string.Empty, DateTime.UtcNow.ToString("o"));
        }
    }
}
