/*
 * Holds an aircraft's FMS provider type and whether its flights are uploaded to the FMS by
 * default, as plain settable properties.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.Aircraft.Entity
{
    public class EAircraftFMS : IEFMSProvider
    {
        public bool UploadFlightsToFMSAsDefault
        {
            get;

            set;
        }

        public FMSProviderType FMSType
        {
            get;

            set;
        }
    }
}
