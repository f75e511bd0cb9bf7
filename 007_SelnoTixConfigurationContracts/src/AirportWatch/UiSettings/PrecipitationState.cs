/*
 * Layer flags plus an integer opacity with no range check; the shape matches RainviewerState
 * except that this class uses ShowLayer where that one uses ShowLayers.
 */
namespace SelnoTix.Configuration.Contracts.AirportWatch.UiSettings
{
    public class PrecipitationState
    {
        public bool ShowLayer { get; set; }
        public bool ShowStatic { get; set; }
        public bool ShowAnimated { get; set; }
        public int Opacity { get; set; }
    }
}
