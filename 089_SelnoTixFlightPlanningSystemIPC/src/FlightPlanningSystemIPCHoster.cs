/*
 * Hosts the inter-process endpoint and turns incoming calls into events for the application. Open
 * starts a WCF service on a fixed local named-pipe address, serving the handler class. Each call
 * the handler receives is forwarded to this class's one static instance, which raises the matching
 * event. Code must subscribe through Instance, and the client builds its binding and address from
 * the same members so both sides agree.
 */
using SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference;
using System;
using System.ServiceModel;
using System.ServiceModel.Channels;

namespace SelnoTix.FlightPlanningSystem.IPC {
    public class FlightPlanningSystemIPCHoster {
        public const string EndpointAddress = "net.pipe://localhost/PPS8IPCEndPoint";

        public delegate void EditFlightEventHandler(FPLListItem item, string newRoute, string acft);
        public delegate void OpenDraftFlightEventHandler(string filePath);

        public event EditFlightEventHandler EditFlightRequestRecieved;
        public event EventHandler OpenFlightFromFileRecieved;
        public event OpenDraftFlightEventHandler OpenDraftFlightRequestRecieved;

        /// <summary>
        /// Created once by the static initializer, so every handler instance and client reaches the
        /// same object and the same subscribers.
        /// </summary>
        private static FlightPlanningSystemIPCHoster m_instance = new FlightPlanningSystemIPCHoster();

        public static FlightPlanningSystemIPCHoster Instance {
            get { return m_instance; }
        }

        private FlightPlanningSystemIPCHoster() { }

        public Binding CreateBinding() {
            return new NetNamedPipeBinding(NetNamedPipeSecurityMode.None);
        }

        public void Open() {
            ServiceHost host = new ServiceHost(typeof(FlightPlanningIPCHandler));
            host.AddServiceEndpoint(typeof(IFlightPlanningIPCInterface), this.CreateBinding(), EndpointAddress);
            host.Open();
        }

        public void RaiseOpenFlightFromFileRecieved(string fileName) {
            if(OpenFlightFromFileRecieved != null) {
                OpenFlightFromFileRecieved(this, new EventArgs());
            }
        }

        public void RaiseEditFlightRequest(FPLListItem item, string newRoute, string acft) {
            // Each Raise method checks for subscribers first, since invoking an event with none
            // attached would throw a NullReferenceException.
            if(EditFlightRequestRecieved != null) {
                EditFlightRequestRecieved(item, newRoute, acft);
            }
        }

        public void RaiseOpenDraftFlightRequest(string filePath) {
            if(OpenDraftFlightRequestRecieved != null) {
                OpenDraftFlightRequestRecieved(filePath);
            }
        }
    }
}
