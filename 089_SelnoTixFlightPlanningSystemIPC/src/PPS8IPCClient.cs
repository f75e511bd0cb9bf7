/*
 * Sends requests to a running host over the named pipe. The constructor builds a channel proxy
 * from the hoster's binding and address, each interface method forwards to that proxy, and Dispose
 * closes the channel.
 */
using SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference;
using System.ServiceModel;
using System.ServiceModel.Channels;

namespace SelnoTix.FlightPlanningSystem.IPC {
    public class PPS8IPCClient :IFlightPlanningIPCInterface, System.IDisposable  {
        private IFlightPlanningIPCInterface m_channel;

        public PPS8IPCClient() {
            Binding binding = FlightPlanningSystemIPCHoster.Instance.CreateBinding();
            EndpointAddress endPoint = new EndpointAddress(FlightPlanningSystemIPCHoster.EndpointAddress);
            m_channel = ChannelFactory<IFlightPlanningIPCInterface>.CreateChannel(binding, endPoint);
        }

        public void EditFlightWithNewRoute(FPLListItem value, string newRoute, string acft) {
            m_channel.EditFlightWithNewRoute(value, newRoute, acft);
        }

        public void OpenDraftFlightFromFile(string filePath) {
            m_channel.OpenDraftFlightFromFile(filePath);
        }

        public void Dispose() {
            ICommunicationObject comm = m_channel as ICommunicationObject;
            if (comm == null) return;
            try {
                // A faulted channel can only be aborted, because Close would throw; if Close
                // itself fails with a communication or timeout error, Abort still releases the
                // channel.
                if (comm.State == CommunicationState.Faulted) comm.Abort();
                else comm.Close();
            } catch (CommunicationException) {
                comm.Abort();
            } catch (System.TimeoutException) {
                comm.Abort();
            }
        }
    }
}
