/*
 * Carries one airport's landing result: the chosen runway and flap, the weather used, a limit code
 * and two maximum landing masses; ERWALandingResult collects these in its list.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Domain.ASRWAnalysis.Adapter
{
    public class ERWALandingAirportResult : IERWALandingAirportResult
    {
        public string AirportICAOId { get; set; }

        public string LandingFlap { get; set; }

        public string SelectedRunway { get; set; }

        public IEAirportMetCondition Weather { get; set; }

        public string LimitCode { get; set; }

        public ASMass MaxQuickTurnaroundWeight { get; set; }

        public ASMass MaxRunwayLandingWeight { get; set; }
    }
}
