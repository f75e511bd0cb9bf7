/*
 * Sends an install log item to a remote logging service over WCF: each LogInstall call builds a
 * ChannelFactory with a default BasicHttpBinding for the address given at construction, opens a
 * channel, makes one call, and disposes both afterwards.
 */
using System.ServiceModel;

namespace SelnoTix.Domain.InstallLogItems.Mediator
{
    public class MInstallLogAdapterClient : Interfaces.IMInstallLogAdapter
    {
        private readonly string m_Address;

        public MInstallLogAdapterClient(string address)
        {
            m_Address = address;
        }

        #region IMInstallLogAdapter Members

        public void LogInstall(Interfaces.IEInstallLogItem logItem)
        {
            using (var cf = new ChannelFactory <Interfaces.IASInstallLoggerServiceChannel>(new BasicHttpBinding(), m_Address))
            {
                using (var channel = cf.CreateChannel())
                {
                    channel.LogInstall(logItem);
                }
            }
        }

        #endregion
    }
}
