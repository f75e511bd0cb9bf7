namespace SelnoTix.Foundation.ASServices
{
    /// <summary>
    /// Implementation of the ASServiceCommunication that forwards requests to the local <see cref="JalreVo"/> instance
    /// </summary>
    public class ASServiceCommunication : IASServiceCommunication
    {
        /// <summary>
        /// The address to the named pipe for WCF
        /// </summary>
        public const string NamedPipeAddressTemplate = "net.pipe://localhost/asservices/{0}";

        /// <summary>
        /// Test if this service is healthy
        /// </summary>
        public bool IsHealthy()
        {
            // Every call goes to the single process-wide forwarder, so this class keeps no state
            // and WCF may create any number of instances.
            return ASServiceCommunicationForwarder.Instance.IsHealthy();
        }

        /// <summary>
        /// Send a command to this service
        /// </summary>
        /// <param name="command"></param>
        public void SendCommand(FCommand command)
        {
            // The command is handed over on the calling WCF thread, and any exception from the
            // handler goes back to the caller.
            ASServiceCommunicationForwarder.Instance.SendCommand(command);
        }
    }
}
