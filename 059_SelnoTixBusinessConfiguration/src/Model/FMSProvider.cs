/*
 * Plain settings holder pairing an FMS provider type with a default upload flag.
 */
namespace SelnoTix.Business.Configuration.Model
{
    public class FMSProvider
    {
        public FMSProviderType FMSType{ get; set; }
        public bool UploadFlightsToFMSAsDefault { get; set; }
    }
}
