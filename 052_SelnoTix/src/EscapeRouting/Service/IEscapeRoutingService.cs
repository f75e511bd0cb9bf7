/*
 * Declares the WCF service contract in the SelnoTix.EscapeRouting.Service.DataContracts namespace.
 * Alive takes no argument and returns a string. The other three operations each take their own
 * request type and return an EscapeRoutingResponse.
 */
using System.ServiceModel;
using SelnoTix.EscapeRouting.Service.DataContracts;

namespace SelnoTix.EscapeRouting.Service
{
    [ServiceContract(Namespace = "SelnoTix.EscapeRouting.Service.DataContracts")]
    public interface IEscapeRoutingService
    {

        [OperationContract]
        string Alive();

        [OperationContract]
        EscapeRoutingResponse SetEscapeRoutingParms(EscapeRoutingSetParmsRequest request);

        [OperationContract]
        EscapeRoutingResponse GetEscapeRouting(EscapeRoutingRequest request);

        [OperationContract]
        EscapeRoutingResponse EscapeRoutingAndDriftDown(EscapeRoutingAndDriftDownRequest request);

    }
}
