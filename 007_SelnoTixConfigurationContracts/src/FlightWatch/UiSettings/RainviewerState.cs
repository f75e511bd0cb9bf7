/*
 * Layer flags and an integer opacity, mirroring PrecipitationState except that its first flag is
 * ShowLayers.
 */
namespace SelnoTix.Configuration.Contracts.FlightWatch.UiSettings
{
    public class RainviewerState
    {
        public bool ShowLayers { get; set; }
        public bool ShowStatic { get; set; }
        public bool ShowAnimated { get; set; }
        public int Opacity { get; set; }

    }
}
