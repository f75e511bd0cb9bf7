/*
 * Plain data holder that pairs an FMS provider type with whether flights are uploaded to it by
 * default.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.Configurations.Entity
{
    public class EFMSProvider : IEFMSProvider
    {
        public bool UploadFlightsToFMSAsDefault { get; set; }

        public FMSProviderType FMSType
        {
            get;
            set;
        }

    }
}
