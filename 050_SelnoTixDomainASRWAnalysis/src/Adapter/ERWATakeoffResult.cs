/*
 * Carries the takeoff result of an analysis: the chosen runway and flap, the weather used, a limit
 * code and the maximum runway takeoff mass.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Domain.ASRWAnalysis.Adapter
{
    public class ERWATakeoffResult : IERWATakeoffResult
    {
        public string TakeOffFlap { get; set; }

        public string SelectedRunway { get; set; }

        public IEAirportMetCondition Weather { get; set; }

        public string LimitCode { get; set; }

        public ASMass MaxRunwayTakeOffWeight { get; set; }
    }
}
