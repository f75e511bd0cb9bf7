/*
 * Three independent flags, all false unless set, that toggle a layer, its labels and its zones.
 */
namespace SelnoTix.Configuration.Contracts.AirportWatch.UiSettings
{
    public class FirState
    {
        public bool ShowLayer { get; set; }
        public bool ShowLabels { get; set; }
        public bool ShowZones { get; set; }
    }
}
