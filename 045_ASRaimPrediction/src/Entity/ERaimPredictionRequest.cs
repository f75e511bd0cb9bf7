/*
 * Bundles what one prediction call needs into a read-only object: the user, the aircraft's RAIM
 * settings, callsign, tail number, flight log and up to two alternate airports.
 * MRaimPredictionAdapterDWI.GetRaimPrediction unpacks it field by field into its request builder.
 * Values are stored exactly as given, with no null checks, and only the alternates are declared
 * nullable.
 */
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;

namespace ASRaimPrediction.Entity
{
    public class ERaimPredictionRequest
    {
        private readonly IUser m_User;
        private readonly IEAircraftRaimSettings m_AircraftRaimSettings;
        private readonly string m_AtcCallsign;
        private readonly string m_TailNumber;
        private readonly EFlightLog m_Flightlog;
        private readonly IAirport? m_Alternate1;
        private readonly IAirport? m_Alternate2;

        public ERaimPredictionRequest(
            IUser user,
            IEAircraftRaimSettings aircraftRaimSettings,
            string atcCallsign,
            string tailNumber, 
            EFlightLog flightlog,
            IAirport? alternate1,
            IAirport? alternate2)
        {
            m_User = user;
            m_AircraftRaimSettings = aircraftRaimSettings;
            m_AtcCallsign = atcCallsign;
            m_TailNumber = tailNumber;
            m_Flightlog = flightlog;
            m_Alternate1 = alternate1;
            m_Alternate2 = alternate2;
        }

        /// <summary>
        /// Read through the user's current account on every access instead of being stored at
        /// construction, so it reflects whichever account is current when read; the DWI adapter
        /// passes it to IsEnabled.
        /// </summary>
        public string? PPSName => m_User.CurrentAccount.Name;
        public IUser User => m_User;
        public IEAircraftRaimSettings AircraftRaimSettings => m_AircraftRaimSettings;
        public string AtcCallsign => m_AtcCallsign;
        public string TailNumber => m_TailNumber;
        public EFlightLog FlightLog => m_Flightlog;
        public IAirport? Alternate1 => m_Alternate1;
        public IAirport? Alternate2 => m_Alternate2;
    }
}
