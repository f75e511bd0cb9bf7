/*
 * Writes a flight log as an ARINC 633 XML flight plan and places the matching schema file beside
 * it. The command reuses the base class only for its path, so it hands the base no flight spec and
 * works from the flight log alone. Execute asks MArinc633Manager for the XML, writes it with
 * overwrite, and copies the schema from the PPS program-files directory. Unlike the base command,
 * it adds nothing to the recent-drafts list.
 */
using System.IO;
using SelnoTix.Domain.BelvaTo;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Domain.ServiceInterfaces.Entity;
using SelnoTix.Legacy;
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Domain.DraftFlight {
    /// <summary>
    /// Command that is responsible for saving an ARINC 633 flight plan to the file path given in the
    /// constructor.  This command will also copy the schema file associated with the generated flight
    /// plan next to it.
    /// </summary>
    public class MSaveArinc633FlightPlanCommand : MSaveFlightplanCommand {
        public MSaveArinc633FlightPlanCommand(IFlightLog genericFlightLog, string fullFilePath,
                DraftFlightStatus draftFlightStatus, string draftNote) : base(null, fullFilePath,
                draftFlightStatus, draftNote) {
            _flightLog = genericFlightLog;
        }

        public override ESaveCommandReturnType Execute() {
            ESaveCommandReturnType retVal = ESaveCommandReturnType.NoError;

            // A missing log yields FlightLogNull, and an empty or non-string plan yields
            // FlightPlanError. Either way no file is written.
            if (FlightLog != null) {
                var xmlString = MArinc633Manager.Instance.CreateFlightPlan(FlightLog) as string;

                if (!string.IsNullOrEmpty(xmlString)) {
                    // FileMode.Create truncates any existing file at the path.
                    using (StreamWriter writer = new StreamWriter(new FileStream(FullFilePath, FileMode.Create))) {
                        writer.Write(xmlString);
                    }

                    ASDirectory programFilesDir =
                            EApplicationAccessor.GenericInstance.ApplicationSettings.GetProgramFilesDir(
                                PPSPrograms.PPS);

                    var schemaFileName = MArinc633Manager.Instance.Arinc633SchemaFileName;

                    var origSchemaFile = Path.Combine(programFilesDir.ToString(), schemaFileName);

                    // GetDirectoryName returns null for a root path, and the schema copy is then
                    // skipped.
                    var saveDir = Path.GetDirectoryName(FullFilePath);

                    if (saveDir != null)
                    {
                        try
                        {
                            // The third argument lets an older schema copy in the target folder be
                            // overwritten.
                            File.Copy(origSchemaFile, Path.Combine(saveDir, schemaFileName), true);
                        }
                        catch (System.Exception ex)
                        {
                            s_Log.CriticalError(ex.ToString());
                            // The error is logged and rethrown, so the caller sees the failure
                            // even though the XML file has already been written.
                            throw;
                        }
                    }

                } else {
                    retVal = ESaveCommandReturnType.FlightPlanError;
                }

            } else {
                retVal = ESaveCommandReturnType.FlightLogNull;
            }

            return retVal;
        }

        private const string FileExtension = ".xml";
        private readonly IFlightLog _flightLog;
        private IFlightLog FlightLog => _flightLog;

        private static ASLog s_Log = ASLogManager.Instance.GetLogger(typeof(MSaveArinc633FlightPlanCommand));
    }
}
