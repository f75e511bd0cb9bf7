/*
 * Pairs a settable FMSProviderType with a flag for uploading flights by default.
 */
namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IEFMSProvider
    {
        bool UploadFlightsToFMSAsDefault { get; set; }
        FMSProviderType FMSType { get; set; }
    }
}
