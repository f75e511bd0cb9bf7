/*
 * Lists every file ending in the FLT extension in one directory, loads each into a flight
 * specification for the configured user, and skips with a logged warning any file that yields no
 * valid flight. Looking up one id rescans and reloads the whole directory. Writes go through a
 * nested transaction that buffers FLT text per file path and only touches the disk on commit.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.ASFlight.FlightCalculation;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.FlightSpecificationErrorHandling;
using SelnoTix.Domain.ASFlight.Mediator;
using SelnoTix.Domain.ASFlight.PPSEXECalculationHandling;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASMediator.Managers;
using SelnoTix.Utility.ASErrorHandling;
using VB.SelnoTix.LegacyFoundation.ASFLTFileFoundation;

namespace SelnoTix.Domain.Flight
{
    /// <summary>
    /// The flights of one directory, one FLT file (&lt;unique id&gt;.flt) a flight. A file is read
    /// with the FLT loader for the user; a file that gives no flight is left out with a warning.
    /// </summary>
    public class MFlightFLTFileAdapter : IMFlightFoundationAdapter
    {
        private const string FLTExtension = ".flt";
        private readonly string m_Directory;
        private readonly IUser m_User;

        public MFlightFLTFileAdapter(string directory, IUser user)
        {
            m_Directory = directory;
            m_User = user;
        }

        /// <summary>
        /// Directory.GetFiles throws if the directory does not exist, so a missing directory fails
        /// the whole read rather than giving an empty list.
        /// </summary>
        public IEnumerable<EFlightSpecification> GetAllData()
        {
            var loader = new MFlightFLTLoader(m_User);
            var flights = new List<EFlightSpecification>();
            foreach (string file in Directory.GetFiles(m_Directory, "*" + FLTExtension))
            {
                EFlightSpecification flight = null;
                FlightSpecificationErrorResult result = null;
                FLTFile flt = new FLTFileReader().LoadFLTFile(file);
                if (flt != null)
                {
                    result = loader.ValidateFLTFile(flt, MFlightFLTLoader.FlightListSource.CrewBriefing.ToString(), out flight);
                }
                // When the reader returns null, both flight and result stay null; the flight check
                // comes first so result is never dereferenced then, and the log uses
                // result?.ErrorString for the same reason.
                if (flight == null || result.ErrorOccurred)
                {
                    s_logger.Warning("Flight file " + file + " is not valid and will be skipped. " + result?.ErrorString);
                    continue;
                }
                flights.Add(flight);
            }
            return flights;
        }

        public EFlightSpecification GetData(Guid identifier)
        {
            // Each call reloads and validates every file, and returns null when no flight has the
            // identifier.
            return GetAllData().FirstOrDefault(f => f.GetIdentifier() == identifier);
        }

        public void Clean()
        {
        }

        public IMTransactionBase<Guid, EFlightSpecification> StartTransaction()
        {
            // Each transaction gets its own buffer, so concurrent transactions do not see each
            // other's pending writes.
            return new MFlightFLTFileTransaction(m_Directory);
        }

        /// <summary>
        /// Writes the FLT file of each inserted or updated flight (the FLT that a calculation of its
        /// route takes) and deletes that of each deleted flight, all on commit.
        /// </summary>
        private class MFlightFLTFileTransaction : MGenericTransaction<Guid, EFlightSpecification>
        {
            private readonly string m_Directory;
            /// <summary>
            /// Keyed by full path: a later operation on the same id replaces an earlier one, so
            /// insert then delete ends as a delete; a null value marks a file for deletion.
            /// </summary>
            private Dictionary<string, string> m_Files;

            public MFlightFLTFileTransaction(string directory)
            {
                m_Directory = directory;
            }

            private string fileName(Guid identifier)
                => Path.Combine(m_Directory, identifier + FLTExtension);

            /// <summary>
            /// The file text is built from the flight's own route as a main calculation.
            /// </summary>
            private string fltText(EFlightSpecification data)
                => new FLTFileSaver().GetFLTText(PPSEXECalculationDataHelperLocator.PPSEXECalculationDataHelper
                    .GetFLTFileData(data, data.FlightRoute, EFlightCalculationType.Main, Guid.Empty));

            /// <summary>
            /// A fresh buffer per execution; FinalizeExecution drops it again.
            /// </summary>
            protected override void InitializeExecution()
                => m_Files = new Dictionary<string, string>();

            protected override void Insert(Guid identifier, EFlightSpecification data)
                => m_Files[fileName(identifier)] = fltText(data);

            protected override void Update(Guid identifier, EFlightSpecification data)
                => m_Files[fileName(identifier)] = fltText(data);

            protected override void Delete(Guid identifier, EFlightSpecification data)
                => m_Files[fileName(identifier)] = null;

            /// <summary>
            /// Nothing is written before this point; File.Delete does not throw when the file is
            /// already gone, and files are written as UTF-16 text.
            /// </summary>
            protected override void Commit()
            {
                foreach (var file in m_Files)
                {
                    if (file.Value == null)
                        File.Delete(file.Key);
                    else
                        File.WriteAllText(file.Key, file.Value, Encoding.Unicode);
                }
            }

            protected override void Rollback()
            {
            }

            protected override void FinalizeExecution()
                => m_Files = null;
        }

        /// <summary>
        /// One logger shared by all instances, used only for skipped files.
        /// </summary>
        static ASLog s_logger = ASLogManager.Instance.GetLogger(typeof(MFlightFLTFileAdapter));
    }
}
