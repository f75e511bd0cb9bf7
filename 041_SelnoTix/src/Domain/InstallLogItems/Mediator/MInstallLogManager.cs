/*
 * Picks the WCF client adapter or the direct SQL adapter and forwards log items to it through one
 * static shared instance.
 */
using SelnoTix.Interfaces;

namespace SelnoTix.Domain.InstallLogItems.Mediator
{
    public enum AdapterLocation : int
    {
        Client = 0, 
        Server = 1,
    }

    public class MInstallLogManager
    {
        private readonly IMInstallLogAdapter m_adapter;
        private static MInstallLogManager s_Instance;

        protected MInstallLogManager(AdapterLocation location, string locationString)
        {
            // For Client, locationString is a service address; any other value treats it as a SQL
            // connection string.
            if (location == AdapterLocation.Client)
                m_adapter = new MInstallLogAdapterClient(locationString);
            else
                m_adapter = new MInstallLogAdapterServer(locationString);
        }

        public static MInstallLogManager Instance(AdapterLocation location, string locationString)
        {
            // Only the first call's arguments take effect; later calls return the existing
            // instance and ignore location and locationString.
            return s_Instance ?? (s_Instance = new MInstallLogManager(location, locationString));
        }

        public void WriteLog(IEInstallLogItem log)
        {
            m_adapter.LogInstall(log);
        }
    }
}
