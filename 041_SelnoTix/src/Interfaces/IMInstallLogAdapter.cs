/*
 * Common contract of the client and server adapters that MInstallLogManager chooses between.
 */
namespace SelnoTix.Interfaces
{
    public interface IMInstallLogAdapter
    {
        void LogInstall(IEInstallLogItem logItem);
    }
}
