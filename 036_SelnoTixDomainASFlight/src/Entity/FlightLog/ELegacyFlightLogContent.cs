/*
 * Holds the raw main log, recalculation and route file texts. Setting the main log text also
 * rebuilds the MainLog object from it.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.PPSEXE;
using SelnoTix.Domain.ASFlight.Entity.PPSEXE;

namespace SelnoTix.Domain.ASFlight.Entity.FlightLog
{
    public class ELegacyFlightLogContent : IEFlightLogFileContent
    {
        #region Private Members
        private string mainlogFileContent;
        #endregion

        public ELegacyFlightLogContent(string mainlogContent, string recalcFileContent, string routeFileContent)
        {
            // Assigning through the property rather than the field means MainLog is built during
            // construction too.
            MainlogFileContent = mainlogContent;
            RecalcFileContent = recalcFileContent;
            RouteFileContent = routeFileContent;
        }

        #region interface implementations IEFlightLogFileContent
        public IMainLog MainLog { get; set; }

        public string MainlogFileContent
        {
            get { return mainlogFileContent; }
            set
            {
                mainlogFileContent = value;
                // Every assignment replaces MainLog with a new instance built from the value.
                // MainLog reflects the latest text unless it is later set directly.
                MainLog = new MainLog(value);
            }
        }

        public string RecalcFileContent { get; set; }
        public string RouteFileContent { get; set; }
        #endregion
    }
}
