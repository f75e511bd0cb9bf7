/*
 * Defines the WCF service contract that the pipe host serves and the client channel implements;
 * each method is one exposed operation.
 */
using SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference;
using System.ServiceModel;

namespace SelnoTix.FlightPlanningSystem.IPC {
    [ServiceContract]
    public interface IFlightPlanningIPCInterface {
        [OperationContract]
        void EditFlightWithNewRoute(FPLListItem value, string newRoute, string acft);

        [OperationContract]
        void OpenDraftFlightFromFile(string filePath);
    }
}
