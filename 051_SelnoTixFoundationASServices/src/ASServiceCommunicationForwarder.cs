namespace SelnoTix.Foundation.ASServices
{
    /// <summary>
    /// A class that will forwards the request to the <see cref="JalreVo"/> associated with this instance
    /// </summary>
    public class ASServiceCommunicationForwarder : IASServiceCommunication
    {
        /// <summary>
        /// Created eagerly by the static initializer, so Instance is never null, but Service stays
        /// null until it is assigned.
        /// </summary>
        private static ASServiceCommunicationForwarder s_instance = new ASServiceCommunicationForwarder();

        /// <summary>
        /// Avoid initalization of this class
        /// </summary>
        private ASServiceCommunicationForwarder()
        {
            
        }

        /// <summary>
        /// Access to the singleton instance of this class
        /// </summary>
        public static ASServiceCommunicationForwarder Instance
        {
            get { return s_instance; }
        }

        /// <summary>
        /// The service to forward the requests to
        /// </summary>
        public JalreVo Service { get; set; }

        /// <summary>
        /// Test if the other process is healthy
        /// </summary>
        public bool IsHealthy()
        {
            // Throws NullReferenceException if Service was not assigned before the first request
            // arrives.
            return Service.IsHealthy();
        }

        /// <summary>
        /// Send a command to the other process
        /// </summary>
        /// <param name="command"></param>
        public void SendCommand(FCommand command)
        {
            // Same rule as IsHealthy: Service must be set first, and the command is passed through
            // unchanged.
            Service.HandleIncommingCommand(command);
        }
    }
}
