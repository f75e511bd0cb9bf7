/*
 * Read-only event data saying which ETOPS circles to show on the map for a list of airports,
 * together with the distance for the custom circle.
 */
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASUnits.Length;
using System.Collections.Generic;

namespace SelnoTix.Controller.FlightDataController
{
    public class TemporaryEtopsCircleChangedEventArgs : System.EventArgs
    {
        /// <summary>
        /// Flags for three numbered circles and one custom circle; of the four, only the custom
        /// circle has a distance in this object.
        /// </summary>
        private bool m_ShowOnMapETOPSCircle0;
        private bool m_ShowOnMapETOPSCircle1;
        private bool m_ShowOnMapETOPSCircle2;
        private bool m_ShowOnMapETOPSCircleCustom;
        private ASLength m_EtopsDistanceCustom;

        private List<IAirport> m_EtopsAirportList;

        /// <summary>
        /// Stores the list reference as given, without copying, so later changes the caller makes
        /// to that list are visible through EtopsAirportList. No argument is checked for null.
        /// </summary>
        public TemporaryEtopsCircleChangedEventArgs(List<IAirport> etopsAirportList, bool showOnMapETOPSCircle0, bool showOnMapETOPSCircle1, bool showOnMapETOPSCircle2, bool showOnMapETOPSCustom, ASLength etopsDistanceCustom)
        {
            m_EtopsAirportList = etopsAirportList;

            m_ShowOnMapETOPSCircle0 = showOnMapETOPSCircle0;
            m_ShowOnMapETOPSCircle1 = showOnMapETOPSCircle1;
            m_ShowOnMapETOPSCircle2 = showOnMapETOPSCircle2;
            m_ShowOnMapETOPSCircleCustom = showOnMapETOPSCustom;
            m_EtopsDistanceCustom = etopsDistanceCustom;
        }

        public List<IAirport> EtopsAirportList { get { return m_EtopsAirportList; } }
        public bool ShowOnMapETOPSCircle0 { get { return m_ShowOnMapETOPSCircle0; } }
        public bool ShowOnMapETOPSCircle1 { get { return m_ShowOnMapETOPSCircle1; } }
        public bool ShowOnMapETOPSCircle2 { get { return m_ShowOnMapETOPSCircle2; } }
        public bool ShowOnMapETOPSCircleCustom { get { return m_ShowOnMapETOPSCircleCustom; } }
        public ASLength EtopsDistanceCustom { get { return m_EtopsDistanceCustom; } }
    }
}
