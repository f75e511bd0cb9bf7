/*
 * Gathers the aircraft, airports, route and flight level for single-engine operations.
 */
namespace SelnoTix.Domain.ASFlight.Entity.FlightSpecification
{
    using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
    using SelnoTix.Domain.ASRoute;
    using SelnoTix.NavigationDatabase.Interfaces;

    public class SingleEngineOpsFlightSpecData : ISingleEngineOpsFlightSpecData
    {
        private IEFlightRoute m_FlightRoute;

        public IEAircraft Aircraft { get; set; }

        public IAirport DepartureAirport { get; set; }

        public IAirport DestinationAirport { get; set; }

        public IEFlightRoute FlightRoute
        {
            get
            {
                return m_FlightRoute;
            }

            // ATCRoute is copied from the route only when the new value is an EFlightRoute. Any
            // other value, null included, leaves the previous ATCRoute in place, and later changes
            // to the route's ATCRoute are not picked up.
            set
            {
                m_FlightRoute = value;
                if (m_FlightRoute is EFlightRoute)
                {
                    ATCRoute = ((EFlightRoute)m_FlightRoute).ATCRoute;
                }
            }
        }

        public string ATCRoute { get; private set; }

        public int Flightlevel { get; set; }
    }
}
