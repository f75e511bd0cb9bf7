using System.ServiceModel;
using System.ServiceModel.Channels;
using SelnoTix.Foundation.WCFExtensions;

namespace SelnoTix.Foundation.ASServices
{
    /// <summary>
    /// Provides ability to send a command to another <see cref="JalreVo"/> instance (service)
    /// </summary>
    public class ASServiceCommunicationClient : ClientBase<IASServiceCommunication>, IASServiceCommunication
    {
        /// <summary>
        /// Create a new communiction channel to the service through a named pipe (fastest method)
        /// </summary>
        public static ASServiceCommunicationClient CreateNamedPipeClient(string serviceName)
        {
            // The binding must match the service side, so the host has to use a named pipe binding
            // with security mode None as well.
            NetNamedPipeBinding binding = new NetNamedPipeBinding();
            binding.Security.Mode = NetNamedPipeSecurityMode.None;
            string url = string.Format("net.pipe://localhost/asservices/{0}", serviceName);
            EndpointAddress address = new EndpointAddress(url);
            ASServiceCommunicationClient c = new ASServiceCommunicationClient(binding, address);
            return c;
        }

        /// <summary>
        /// Create a connectino by providing a client
        /// </summary>
        public ASServiceCommunicationClient(Binding b, EndpointAddress a) : base(b, a)
        {
            // Runs for every client, including ones built with other bindings, so the resolver is
            // always installed before the first call on Channel.
            GenericResolverInstaller.AddGenericResolver(this);
        }

        /// <summary>
        /// Test if the other process is healthy
        /// </summary>
        public bool IsHealthy()
        {
            return Channel.IsHealthy();
        }

        /// <summary>
        /// Send a command to the other process
        /// </summary>
        /// <param name="command"></param>
        public void SendCommand(FCommand command)
        {
            Channel.SendCommand(command);
        }
    }
}
