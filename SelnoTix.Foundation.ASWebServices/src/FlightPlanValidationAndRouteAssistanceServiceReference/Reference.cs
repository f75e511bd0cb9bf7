// Client proxy of the flight-plan validation service (NM/IFPS): an ICAO flight-plan message is
// validated for an account; the reply lists the IFPS errors and the input errors.
namespace SelnoTix.Foundation.ASWebServices.FlightPlanValidationAndRouteAssistanceServiceReference
{
    using System.Runtime.Serialization;
    using System.ServiceModel;
    using System.ServiceModel.Channels;

    /// <summary>An error of a validation reply: its code, text and category.</summary>
    [DataContract(Namespace = "http://selnotix.aswebservices/flightplanvalidation")]
    [KnownType(typeof(IFPSError))]
    [KnownType(typeof(InputValidationError))]
    public class ASNMError
    {
        [DataMember] public string Code { get; set; }
        [DataMember] public string Description { get; set; }
        [DataMember] public string Category { get; set; }
    }

    /// <summary>
    /// An error that the flight-plan validation service (NM) reports for a route. 047's
    /// ERouteValidationState keeps a list of them.
    /// </summary>
    [DataContract(Namespace = "http://selnotix.aswebservices/flightplanvalidation")]
    public class IFPSError : ASNMError
    {
    }

    /// <summary>
    /// An input error that the flight-plan validation service reports for a request (ERouteValidationState.NMInputErrors).
    /// </summary>
    [DataContract(Namespace = "http://selnotix.aswebservices/flightplanvalidation")]
    public class InputValidationError : ASNMError
    {
    }

    [DataContract(Namespace = "http://selnotix.aswebservices/flightplanvalidation")]
    public class clsFlightPlanValidationReply
    {
        [DataMember] public bool IsValid { get; set; }
        [DataMember] public IFPSError[] IfpsErrors { get; set; }
        [DataMember] public InputValidationError[] InputValidationErrors { get; set; }
    }

    [ServiceContract(Namespace = "http://selnotix.aswebservices/flightplanvalidation")]
    public interface IFlightPlanValidationAndRouteAssistance
    {
        [OperationContract] clsFlightPlanValidationReply ValidateViaFPLString(string accountName, string fpl);
    }

    public class FlightPlanValidationAndRouteAssistanceClient : ClientBase<IFlightPlanValidationAndRouteAssistance>, IFlightPlanValidationAndRouteAssistance
    {
        public FlightPlanValidationAndRouteAssistanceClient(Binding binding, EndpointAddress remoteAddress) : base(binding, remoteAddress)
        {
        }

        public clsFlightPlanValidationReply ValidateViaFPLString(string accountName, string fpl) => Channel.ValidateViaFPLString(accountName, fpl);
    }
}
