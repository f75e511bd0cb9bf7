/*
 * One install record: the server adapter writes the string fields as installlog columns, and each
 * entry of ICAOCodes as a separate installlogicao row.
 */
namespace SelnoTix.Interfaces
{
    public interface IEInstallLogItem
    {
        string PPSVersion { get; set; }
        string WorkstationName { get; set; }
        string ActivityType { get; set; }
        string InstallType { get; set; }
        string WindowsLoginName { get; set; }
        string[] ICAOCodes { get; set; }
        string OS { get; set; }
        string OSVersion { get; set; }
        string OSServicePack { get; set; }
    }
}
