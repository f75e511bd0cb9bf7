/*
 * Base for route factories that read an output file produced in a communication folder. The
 * constructor resolves the output directory once through the overridable GetOutputDataDir. By
 * default that returns the application's temporary communications folder, creating it if it is
 * absent. GetATCOUTResult then reads the result file from a given directory, or returns an empty
 * string when there is no file.
 */
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Controller.FlightDataController;
using SelnoTix.Domain.Aircraft;
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Controller.RouteDataController;

namespace SelnoTix.Controller.RouteDataController
{
    public abstract class GeneratorRouteFactory : RouteFactory
    {
        private ASDirectory m_OutputDir;
        /// <summary>
        /// Exposed through OutputFileName; GetATCOUTResult uses the same name as a literal.
        /// </summary>
        private string m_OutputFileName = "ATCOUT.PPS";
        protected GeneratorRouteFactory(CRouteDataController parent, RouteTypeFlags routeTypeFlag) : base(parent, routeTypeFlag)
        {
            // This runs in the base constructor, so an override of GetOutputDataDir executes
            // before the derived constructor body. It must not rely on fields that constructor
            // sets.
            initializePaths();
        }
        private void initializePaths()
        {
            m_OutputDir = GetOutputDataDir(Parent.FlightSpecification as EFlightSpecification);
        }
        /// <summary>
        /// The flight specification is passed in for overrides; the default ignores it and uses the
        /// application settings folder.
        /// </summary>
        protected virtual ASDirectory GetOutputDataDir(EFlightSpecification flightSpec)
        {
            ASDirectory outputDir = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.TempCommunicationsFolder;
            if (!outputDir.Exists)
            {
                outputDir.Create(false);
            }
            return outputDir;
        }
        public string OutputFileName
        {
            get
            {
                return m_OutputFileName;
            }
        }
        public ASDirectory OutputDir
        {
            get
            {
                return m_OutputDir;
            }
        }
        /// <summary>
        /// Returns the whole file text when ATCOUT.PPS exists in the given directory, otherwise an
        /// empty string.
        /// </summary>
        protected string GetATCOUTResult(ASDirectory outputDir)
        {
            string result = "";
            if (System.IO.File.Exists((System.IO.Path.Combine(outputDir.Path, "ATCOUT.PPS"))))
            {
                return System.IO.File.ReadAllText(System.IO.Path.Combine(outputDir.Path, "ATCOUT.PPS"));
            }
            return result;
        }
    }
}
