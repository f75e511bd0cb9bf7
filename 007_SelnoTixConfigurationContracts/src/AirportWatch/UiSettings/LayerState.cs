/*
 * Groups the layer toggles: two nested state objects, null unless assigned, plus a single flag for
 * the runway layer.
 */
namespace SelnoTix.Configuration.Contracts.AirportWatch.UiSettings
{
    public class LayerState
    {
        public FirState Fir { get; set; }
        public PrecipitationState Precipitation { get; set; }
        public bool ShowRunwayLayer { get; set; }
    }
}
