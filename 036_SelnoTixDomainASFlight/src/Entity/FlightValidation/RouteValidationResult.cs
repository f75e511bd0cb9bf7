/*
 * Groups a route with its NAVData result, its NM result, an overall validity flag and a flight
 * level; it holds data only and computes nothing.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.LogicInterfaces;
using SelnoTix.Domain.ASRoute;

namespace SelnoTix.Domain.ASFlight.Entity.FlightValidation
{
    public class RouteValidationResult
    {
        public bool IsValid { get; set; }        
        public IEFlightRoute Route { get; set; }
        public IValidationResult NAVValidationResult { get; set; }
        public EFlightValidationResult NMValidationResult { get; set; }
        public int FlightLevel { get; set; }
    }
}
