/*
 * Bundles a computed flight log with three related text outputs so they can be passed around as
 * one value. The constructor stores all four, and the properties only return them.
 */
using SelnoTix.Domain.ASFlight.FlightLog;

using SelnoTix.Domain.ASRoute;

namespace SelnoTix.Domain.ASFlight.FlightDataPackage
{
    public class EFlightDataPackage
    {
        /// <summary>
        /// These fields are assigned only in the constructor and have no setters, so a package
        /// never changes after creation. Null arguments are stored as given.
        /// </summary>
        private EFlightLog m_FlightLog;
        private string m_MainLogText;
        private string m_RoutePPSText;
        private string m_RecalcPPSText;

        public EFlightDataPackage(
            EFlightLog flightLog,
            string mainLogText,
            string routePPSText,
            string recalcPPSText
            )
        {
            m_FlightLog = flightLog;
            m_MainLogText = mainLogText;
            m_RoutePPSText = routePPSText;
            m_RecalcPPSText = recalcPPSText;
        }

        public EFlightLog FlightLog
        {
            get { return m_FlightLog; }
        }

        public string MainLogText
        {
            get { return m_MainLogText; }
        }

        public string RoutePPSText
        {
            get { return m_RoutePPSText; }
        }

        public string RecalcPPSText
        {
            get { return m_RecalcPPSText; }
        }
    }
}
