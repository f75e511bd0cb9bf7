using SelnoTix.Domain.ASFlight.FlightCalculation;
using SelnoTix.Domain.ASFlight.FlightLog;

namespace SelnoTix.Controller.FlightDataController
{
    // For the flight list: its manual ATC sheet calculates the flight anew before it sends the flight log.
    public partial class CFlightDataController
    {
        /// <summary>
        /// Calculates the flight anew from its specification; false when there is no calculator, the flight is not
        /// valid or no flight log comes back.
        /// </summary>
        public virtual bool PerformFreshCalculation()
        {
            if (FlightCalculator == null || !IsFlightValid())
            {
                return false;
            }
            FlightLog = m_FlightCalculator.Instance.CalculateFlightLog(FlightSpec, FlightSpec.FlightRoute, EFlightCalculationType.Main) as EFlightLog;
            return FlightLog != null;
        }
    }
}
