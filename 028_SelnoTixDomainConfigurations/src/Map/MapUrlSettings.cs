using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;

namespace SelnoTix.Domain.Configurations.Map
{
    /// <summary>
    /// The tile URL of a map type, the FIR overlay's URL and whether the overlay shows at first.
    /// </summary>
    public class MapUrlSettings : IMapUrlSettings
    {
        public string MapUIrl { get; set; }
        public string FIRMapUrl { get; set; }
        public bool DefaultShowFIRMap { get; set; }
    }
}
