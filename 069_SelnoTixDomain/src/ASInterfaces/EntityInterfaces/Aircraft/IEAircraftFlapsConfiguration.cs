/*
 * Extends the runway-analysis flap setting contract with a settable ObsCategory string.
 */
namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces.Aircraft
{
    public interface IEAircraftFlapsConfiguration : IERunwayAnalysisFlapSetting
    {
        string ObsCategory { get; set; }
    }
}
