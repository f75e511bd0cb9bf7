/*
 * Receives each call arriving over the named pipe and passes its arguments unchanged to the
 * matching Raise method on the shared hoster singleton, which fires the event.
 */
using SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference;

namespace SelnoTix.FlightPlanningSystem.IPC {
    public class FlightPlanningIPCHandler : IFlightPlanningIPCInterface {
        public void EditFlightWithNewRoute(FPLListItem value, string newRoute, string acft) {
            FlightPlanningSystemIPCHoster.Instance.RaiseEditFlightRequest(value, newRoute, acft);
        }

        public void OpenDraftFlightFromFile(string filePath) {
            FlightPlanningSystemIPCHoster.Instance.RaiseOpenDraftFlightRequest(filePath);
        }
    }
}
