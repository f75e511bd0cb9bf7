using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.FlightPlanning.ViewModel
{
    /// <summary>
    /// Holds the met conditions of the airports involved in a flight.
    /// </summary>
    public class MetConditions
    {
        public IEAirportMetCondition TakeOffMetCondition { get; set; }

        public IEAirportMetCondition LandingMetCondition { get; set; }

        public IEAirportMetCondition ALT1MetCondition { get; set; }

        public IEAirportMetCondition ALT2MetCondition { get; set; }

        public IEAirportMetCondition DALTMetCondition { get; set; }
    }
}
