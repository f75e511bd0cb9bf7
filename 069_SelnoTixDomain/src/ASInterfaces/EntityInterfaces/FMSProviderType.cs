/*
 * Lists FMS provider kinds; ARINC to SITA take implicit values 0 to 4, and LidoFMSProvider
 * continues the sequence at 5.
 */
namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public enum FMSProviderType 
    {
        ARINC, 
        GDC,
        SATCOMD, 
        UNIV,
        SITA,
        LidoFMSProvider = 5,
        ERAUProvider = 6,
        SelnoTixFFP = 7,
        SelnoTixRVSM = 8,
        SelnoTixOFP = 9,
    }
}
