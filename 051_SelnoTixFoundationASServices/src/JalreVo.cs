using System.ServiceModel;
using SelnoTix.Foundation.WCFExtensions;

namespace SelnoTix.Foundation.ASServices
{
    /// <summary>
    /// Base of a service run by <see cref="ASServiceStarter"/>: while started it answers other
    /// processes on its named pipe (net.pipe://localhost/asservices/&lt;ServiceName&gt;), handing
    /// their health checks and commands to this instance.
    /// </summary>
    public abstract class JalreVo
    {
        private ServiceHost m_Host;

        /// <summary>
        /// The service's name, which is also the last segment of its pipe address.
        /// </summary>
        public string ServiceName { get; set; }

        public void StartService()
        {
            ASServiceCommunicationForwarder.Instance.Service = this;

            var binding = new NetNamedPipeBinding();
            binding.Security.Mode = NetNamedPipeSecurityMode.None;
            m_Host = new ServiceHost(typeof(ASServiceCommunication));
            m_Host.AddServiceEndpoint(typeof(IASServiceCommunication), binding, string.Format(ASServiceCommunication.NamedPipeAddressTemplate, ServiceName));
            GenericResolverInstaller.AddGenericResolver(m_Host);
            m_Host.Open();

            OnStart();
        }

        public void StopService()
        {
            OnStop();

            if (m_Host != null)
            {
                if (m_Host.State == CommunicationState.Faulted)
                    m_Host.Abort();
                else
                    m_Host.Close();
                m_Host = null;
            }
        }

        /// <summary>
        /// The service's own work starts here, after its pipe is open.
        /// </summary>
        protected abstract void OnStart();

        protected abstract void OnStop();

        /// <summary>
        /// True while the service can do its work; a service that can hang overrides this.
        /// </summary>
        public virtual bool IsHealthy()
        {
            return m_Host != null && m_Host.State == CommunicationState.Opened;
        }

        public abstract void HandleIncommingCommand(FCommand command);
    }
}
