/*
 * Groups four flight-level optimisation result sets: main, two alternative cruise profiles and a
 * lower-weight case. It holds data only.
 */
using SelnoTix.Domain.ASFlight.Entity.FlightOptFlightlevel;
namespace SelnoTix.Domain.ASFlight.Entity.FlightLog
{
    public  class EFlightLevelOptimizationData
    {
        public OptFlightlevelCollection MainData { get; set; }
        public OptFlightlevelCollection AlternativeCruiseProfileData { get; set; }
        public OptFlightlevelCollection SecondAlternativeCruiseprofileData { get; set; }
        public OptFlightlevelCollection LowerWeightData { get; set; }
    }
}
