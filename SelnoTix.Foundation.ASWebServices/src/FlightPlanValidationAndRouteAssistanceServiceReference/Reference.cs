// Client proxy of the flight-plan validation service (NM): a flight plan, given as a flight log
// or as ICAO FPL text, is checked and the reply lists the IFPS errors and the input errors found.
namespace SelnoTix.Foundation.ASWebServices.FlightPlanValidationAndRouteAssistanceServiceReference
{
    using System;
    using SelnoTix.Domain.ServiceInterfaces.Entity;
    using System.Runtime.Serialization;
    using System.ServiceModel;
    using System.ServiceModel.Channels;

    [ServiceContract(Namespace = "http://selnotix.aswebservices/flightplanvalidation")]
    public interface IFlightPlanValidationAndRouteAssistance
    {
        [OperationContract]
        clsFlightPlanValidationReply ValidateViaFlightLog(EDTOFlightLog flightLog);

        [OperationContract]
        clsFlightPlanValidationReply ValidateViaFPLString(string customerName, string fplString);
    }

    public class FlightPlanValidationAndRouteAssistanceClient : ClientBase<IFlightPlanValidationAndRouteAssistance>, IFlightPlanValidationAndRouteAssistance
    {
        public FlightPlanValidationAndRouteAssistanceClient(Binding binding, EndpointAddress remoteAddress) : base(binding, remoteAddress)
        {
        }

        public clsFlightPlanValidationReply ValidateViaFlightLog(EDTOFlightLog flightLog) => Channel.ValidateViaFlightLog(flightLog);

        public clsFlightPlanValidationReply ValidateViaFPLString(string customerName, string fplString) => Channel.ValidateViaFPLString(customerName, fplString);
    }

    [DataContract]
    public class clsFlightPlanValidationReply
    {
        [DataMember] public bool IsValid { get; set; }
        [DataMember] public IFPSError[] IfpsErrors { get; set; }
        [DataMember] public InputValidationError[] InputValidationErrors { get; set; }
    }

    /// <summary>
    /// An error that the validation reports: its code (e.g. "(R)ROUTE152", or ASNMServiceErrorException
    /// and ASNMServiceErrorStack when the service could not reach NM), its text and its category.
    /// </summary>
    [DataContract]
    public class ASNMError
    {
        [DataMember] public string Code { get; set; }
        [DataMember] public string Description { get; set; }
        [DataMember] public string Category { get; set; }
    }

    /// <summary>An error that IFPS finds in a flight plan.</summary>
    [DataContract]
    public class IFPSError : ASNMError
    {
    }

    /// <summary>An error in the request itself, found before the plan goes to IFPS.</summary>
    [DataContract]
    public class InputValidationError : ASNMError
    {
    }
}
