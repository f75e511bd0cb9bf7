using SelnoTix.Domain.Aircraft;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASIoUtility;
using ASConfiguration;
using FastRouting;
using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Controller.RouteDataController
{
    /// <summary>
    /// Process-wide singleton that writes the FastRouting settings file and launches the route
    /// viewer.
    /// </summary>
    public class FastRoutingHelper
    {
        private static FastRoutingHelper m_Instance;
        private static object m_InstanceLockObject = new object();

        /// <summary>
        /// Defines the startup mode for FastRouting
        /// Normal - Fastrouting startup mode is not set as parameter in the ini file
        /// ShowRoute - used when user only wants to visualize a given route
        /// ShowAirway - used when user only wants to visualize a given airway
        /// </summary>
        public enum FastroutingStartupMode
        {
            Normal = 0,
            ShowRoute = 1,
            ShowAirway = 2,
            // RouteEditor opens FastRouting in this mode; the file is written as in Normal.
            FileExtendsionBasedOnParentForm = 3,
        }
        
        private ASLog m_logger = ASLogManager.Instance.GetLogger(typeof(FastRoutingHelper));


        protected FastRoutingHelper()
        {

        }

        public static FastRoutingHelper Instance()
        {
            // The lock makes lazy creation thread-safe, so concurrent first calls share one
            // instance.
            lock (m_InstanceLockObject)
            {
                if (m_Instance == null)
                {
                    m_Instance = new FastRoutingHelper();
                }
                return m_Instance;
            }
        }

        /// <summary>
        /// Sends the given route to fastrouting for visualization
        /// </summary>
        public void VisualizeRouteInFastRouting(IUser user, EAirport departure, EAirport destination, int flightlevel, DateTime departureTime, EAircraft aircraft, string ATCRoute, IEFlightRules flightRules)
        {
            // The viewer reads and writes through the temp communications folder, so it must exist
            // before anything is started.
            ASDirectory outputDir = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.TempCommunicationsFolder;
            if (!outputDir.Exists)
                throw new ApplicationException(string.Format("The output directory: {0} doesn't exist.", outputDir.Path));

            frmMain frmFRT = new frmMain();
            // Each visualisation gets a fresh Guid. ShowRoute mode blanks ADEP, DEST and ACFT in
            // the file, so the airport identifiers passed here are not written. A null departure
            // or destination still throws before that, when .Identifier is read.
            string iniFilePath = GenerateFastRoutingIniFile(FastRoutingHelper.FastroutingStartupMode.ShowRoute, user, Guid.NewGuid(), departure.Identifier, destination.Identifier
                                                                , flightlevel, departureTime, aircraft, outputDir, false, "", ATCRoute, "", false, null, flightRules);
            // Starts the viewer with the path of the file just written.
            frmFRT.Main(FastRoutingIniPath(iniFilePath));
        }

        /// <summary>
        /// The ini file's path as FastRouting takes it: written with Windows backslashes, so that a folder named as a
        /// drive ("C:") keeps the ":\" that FastRouting asks of an ini file's path.
        /// </summary>
        public static string FastRoutingIniPath(string iniFilePath)
        {
            return iniFilePath.Replace(Path.DirectorySeparatorChar, '\\');
        }

        /// <summary>
        /// Generates a FastRouting ini file
        /// </summary>
        /// <param name="startupMode">Defines the default startup mode for fastrouting</param>
        /// <param name="uniqueId">Unique flight identifier</param>
        public string GenerateFastRoutingIniFile(FastroutingStartupMode startupMode, IUser user, Guid uniqueId, string departureAirportIdentifier, string destinationAirportIdentifier,
                                           int flightLevel, DateTime departureTime, string aircraftIdentifier, ASDirectory outputDirectory,
                                           bool isExOpsFlight, string eropsAirportList, string atcRoute, string airwayId, bool isPdpFlight, PDPPoint pdpPoint, IEFlightRules flightRules)
        {

            // Wraps the aircraft name in a bare EAircraft; only Name is used when the file is
            // written.
            EAircraft SelectedACFT = new EAircraft() { Name = aircraftIdentifier };
            return GenerateFastRoutingIniFile(startupMode, user, uniqueId, departureAirportIdentifier, destinationAirportIdentifier, flightLevel, departureTime, SelectedACFT,
                    outputDirectory, isExOpsFlight, eropsAirportList, atcRoute, airwayId, isPdpFlight, pdpPoint, flightRules);
        }


        /// <summary>
        /// Method to generate the FastRouting ini file
        /// </summary>
        public string GenerateFastRoutingIniFile(FastroutingStartupMode startupMode, IUser user, Guid uniqueId, string ADEPIdentifier, string DESTIdentifier, int Flightlevel, DateTime DepartureTime, EAircraft Aircraft,
                                                 ASDirectory OutputDir, bool isExOPSFlight, string eropsAirportList, string ATCRoute, string airwayId, bool isPDPFlight, PDPPoint pdpPoint, IEFlightRules flightRules)
        {

            // Fails before any content is built, so no partial file is written.
            if (!OutputDir.Exists)
            {
                throw new System.Exception(string.Format("Error generating FastRouting ini file - the Output dir {0} doesn't exist", OutputDir));
            }

            StringBuilder iniFileContent = new StringBuilder();

            // If the startup mode is show airway, then set the airway to show
            if (startupMode == FastroutingStartupMode.ShowAirway)
            {
                // The mode line goes first, ahead of UniqueId and the flight parameters.
                iniFileContent.AppendLine(string.Format("SHOWAIRWAY;{0}", airwayId));
            }

            if (startupMode == FastroutingStartupMode.ShowRoute)
            {
                iniFileContent.AppendLine(string.Format("SHOWROUTE;"));
            }
            iniFileContent.AppendLine(string.Format("UniqueId;{0}", uniqueId.ToString()));
            // If Startupmode is different from normal, then only write a few flightplan parameter, that's needed for fastrouting in this case
            if (startupMode == FastroutingStartupMode.ShowAirway || startupMode == FastroutingStartupMode.ShowRoute)
            {
                // In the show modes the airport and aircraft keys are still written, with empty
                // values.
                iniFileContent.AppendLine(string.Format("ADEP;{0}", ""));
                iniFileContent.AppendLine(string.Format("DEST;{0}", ""));
                iniFileContent.AppendLine(string.Format("ACFT;{0}", ""));

            }
            else
            {
                iniFileContent.AppendLine(string.Format("ADEP;{0}", ADEPIdentifier));
                iniFileContent.AppendLine(string.Format("DEST;{0}", DESTIdentifier));
                iniFileContent.AppendLine(string.Format("ACFT;{0}", Aircraft == null ? "" : Aircraft.Name));
            }

            iniFileContent.AppendLine(string.Format("FLIGHTLEVEL;{0}", Flightlevel.ToString()));
            // Departure time is written as yyyyMMddHHmm, for example 2 March 14:05 of a year Y
            // becomes Y03021405. It uses the invariant culture's Gregorian calendar.
            iniFileContent.AppendLine(string.Format("STD;{0}", DepartureTime.ToString("yyyyMMddHHmm", CultureInfo.InvariantCulture)));

            // If we recieved an atc route, that we should use
            if (string.IsNullOrEmpty(ATCRoute))
            {
                // Null or empty routes are written as the literal NewRoute.
                iniFileContent.AppendLine(string.Format("ATCROUTE;{0}", "NewRoute"));
            }
            else
            {
                iniFileContent.AppendLine(string.Format("ATCROUTE;{0}", ATCRoute));
            }

            iniFileContent.AppendLine(string.Format("OUTPUTDIR;{0}", OutputDir.Path));
            // Booleans go through bool.ToString, giving True or False.
            iniFileContent.AppendLine(string.Format("ISEROPSFLIGHT;{0}", isExOPSFlight.ToString()));
            iniFileContent.AppendLine(string.Format("ISPDPFLIGHT;{0}", isPDPFlight.ToString()));
            // The PDP point lines appear only for a PDP flight with a point; otherwise only
            // ISPDPFLIGHT;False or True is written.
            if (isPDPFlight && pdpPoint != null)
            {
                iniFileContent.AppendLine(string.Format("PDPPOINT;{0}", pdpPoint.Identifier));
                // Invariant culture keeps the decimal point a dot whatever the machine locale.
                iniFileContent.AppendLine(string.Format("PDPPOINTLAT;{0}", pdpPoint.Position.Latitude.ToString(CultureInfo.InvariantCulture)));
                iniFileContent.AppendLine(string.Format("PDPPOINTLON;{0}", pdpPoint.Position.Longitude.ToString(CultureInfo.InvariantCulture)));
            }
            iniFileContent.AppendLine(string.Format("EROPSAIRPORTLIST;{0}", eropsAirportList));
            // Throws on a null user or a null flightRules; these lines come after most content is
            // built but before the file is written.
            iniFileContent.AppendLine(string.Format("USER;{0}", user.UserName.UserName));
            iniFileContent.AppendLine(string.Format("FLIGHTRULES;{0}", flightRules.ShortName));

            // The file name is fixed, so each call overwrites the previous Fastrouting.ini in that
            // folder.
            string iniFileName = Path.Combine(OutputDir.Path, "Fastrouting.ini");
            File.WriteAllText(iniFileName, iniFileContent.ToString());
            // Any write failure normally throws from WriteAllText already; this check is an extra
            // guard after it.
            if (!File.Exists(iniFileName))
            {
                throw new Exception("Error writing Fastrouting ini file");
            }
            return iniFileName;
        }
        public ASDirectory GetDefaultOutputDataDir()
        {
            // Builds a FastRouting subfolder under the temp communications folder; the true flag
            // is passed to ASDirectory.
            return new ASDirectory(ASConfiguration.EApplication.GenericInstance.ApplicationSettings.TempCommunicationsFolder, "FastRouting", true);
        }

    }
}
