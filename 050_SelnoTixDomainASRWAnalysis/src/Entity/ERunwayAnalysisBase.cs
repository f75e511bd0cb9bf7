/*
 * Abstract base holding the airport, aircraft and flight phase that runway analysis entities
 * share, all supplied through the constructor. The airport stays fixed once the object is built,
 * while the aircraft and flight phase can be replaced later through their setters.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Domain.ASRWAnalysis.Entity
{
    public abstract class ERunwayAnalysisBase : IERunwayAnalysisBase
    {
        protected ERunwayAnalysisBase(IAirport airport, IEAircraft aircraft, RunwayAnalysisFlightPhase flightPhase)
        {
            m_Airport = airport;
            m_Aircraft = aircraft;
            m_FlightPhase = flightPhase;
        }
        /// <summary>
        /// Read-only, so only the constructor can set the airport.
        /// </summary>
        public IAirport Airport{get{ return (m_Airport); }}
        public IEAircraft Aircraft
        {
            get
            {
                return (m_Aircraft);
            }
            set
            {
                // Assigns only when the value differs, and nothing else follows from the change.
                if (m_Aircraft != value)
                {
                    m_Aircraft = value;
                }
            }
        }
        public RunwayAnalysisFlightPhase FlightPhases
        {
            get
            {
                return (m_FlightPhase);
            }
            set
            {
                if (m_FlightPhase != value)
                {
                    m_FlightPhase = value;
                }
            }
        }

        #region -------- Variables --------
        private IEAircraft m_Aircraft;
        private IAirport m_Airport;
        private RunwayAnalysisFlightPhase m_FlightPhase;
        #endregion
    }
}
