/*
 * Packages an update job's status type, job Guid, message and Stopwatch into one object for event
 * handlers, with settable properties.
 */
using System;
using System.Diagnostics;

namespace SelnoTix.Controller.FlightDataController
{
    // The event argument class for update job status events.
    public class AutoRecalcUpdateJobStatusEventArgs
    {
        #region Constructors

        public AutoRecalcUpdateJobStatusEventArgs(UpdateJobStatusType jobStatusType, Guid jobId, string statusMessage, Stopwatch sw)
        {
            JobStatusType = jobStatusType;
            JobId = jobId;
            StatusMessage = statusMessage;
            // Stopwatch is a class, so handlers share the caller's instance rather than a snapshot
            // of its elapsed time.
            SW = sw;
        }
        #endregion

        #region Properties

        public UpdateJobStatusType JobStatusType { get; set; }
        public Guid JobId { get; set; }
        public string StatusMessage { get; set; }
        public Stopwatch SW { get; set; }

        #endregion

    }
}
