// Client proxy of the flight-plan validation service (NM): a flight plan, given as a flight log
// or as ICAO FPL text, is checked and the reply lists the IFPS errors and the input errors found.
namespace SelnoTix.Foundation.ASWebServices.FlightPlanValidationAndRouteAssistanceServiceReference
{
    using System;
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

    /// <summary>The flight plan to validate: the flight and its times.</summary>
    [DataContract]
    public class EDTOFlightLog
    {
        [DataMember] public EDTOFlightSpecification FlightSpecification { get; set; }
        [DataMember] public EDTOFlightTimes FlightTimes { get; set; }
    }

    [DataContract]
    public class EDTOFlightSpecification
    {
        [DataMember] public EDTOUser User { get; set; }
        [DataMember] public EDTOAircraft Aircraft { get; set; }
        [DataMember] public EDTOFlightATCData ATCData { get; set; }
        [DataMember] public bool IsVFRFlight { get; set; }
        [DataMember] public DateTime DepartureTime { get; set; }
        [DataMember] public EDTOAirport DepartureAirport { get; set; }
        [DataMember] public EDTOAirport DestinationAirport { get; set; }
        [DataMember] public int Flightlevel { get; set; }
        [DataMember] public EDTORoute FlightRoute { get; set; }
        [DataMember] public string ATCItem18Code { get; set; }
    }

    [DataContract]
    public class EDTOUser
    {
        [DataMember] public string UserName { get; set; }
        [DataMember] public EDTOAccount Account { get; set; }
    }

    [DataContract]
    public class EDTOAccount
    {
        [DataMember] public string AccountName { get; set; }
    }

    [DataContract]
    public class EDTOAircraft
    {
        [DataMember] public string AircraftTailNumber { get; set; }
        [DataMember] public EDTOAircraftTypeSpecification AircraftTypeSpecification { get; set; }
        [DataMember] public EDTOSpeed TrueAirSpeed { get; set; }
    }

    [DataContract]
    public class EDTOAircraftTypeSpecification
    {
        [DataMember] public EDTOAircraftType AircraftType { get; set; }
    }

    [DataContract]
    public class EDTOAircraftType
    {
        [DataMember] public string AircraftICAOId { get; set; }
        [DataMember] public EDTOAircraftWakeTurbulenceCategory WakeTurbulenceCategory { get; set; }
    }

    public enum EDTOAircraftWakeTurbulenceCategory { Light, Medium, Heavy, Super }

    public enum SpeedUnit { Knots }

    [DataContract]
    public class EDTOSpeed
    {
        [DataMember] public double Value { get; set; }
        [DataMember] public SpeedUnit Unit { get; set; }
    }

    [DataContract]
    public class EDTOAirport
    {
        [DataMember] public string ICAOCode { get; set; }
    }

    /// <summary>The route as filed: its ATC route string, its distance in nautical miles and its flight level.</summary>
    [DataContract]
    public class EDTORoute
    {
        [DataMember] public string ATCRoute { get; set; }
        [DataMember] public double Distance { get; set; }
        [DataMember] public int FlightLevel { get; set; }
    }

    /// <summary>Flight rules of ICAO item 8: I, V, Y (IFR first) and Z (VFR first).</summary>
    public enum EDTOATCFlightRules { IFR, Visual, IFRFirst, VFRFirst }

    /// <summary>Type of flight of ICAO item 8.</summary>
    public enum EDTOATCFlightType { Scheduled, NonScheduled, General, Military, Special, Informational, Other }

    [DataContract]
    public class EDTOFlightATCData
    {
        [DataMember] public EDTOATCFlightRules FlightRules { get; set; }
        [DataMember] public EDTOATCFlightType ATCFlightType { get; set; }
        [DataMember] public EDTOATCOtherItemFieldList ATCOtherItemFieldList { get; set; }
    }

    [DataContract]
    public class EDTOATCOtherItemFieldList
    {
        [DataMember] public EDTOATCOtherItemField[] ATCOtherItemFields { get; set; }
    }

    /// <summary>A field of ICAO item 18: its key (e.g. "DOF") and its text (e.g. "DOF/240101").</summary>
    [DataContract]
    public class EDTOATCOtherItemField
    {
        [DataMember] public string Key { get; set; }
        [DataMember] public string Text { get; set; }
    }

    public enum TimeUnit { Seconds, Minutes, Hours }

    [DataContract]
    public class EDTOTime
    {
        [DataMember] public double Value { get; set; }
        [DataMember] public TimeUnit Unit { get; set; }
    }

    [DataContract]
    public class EDTOFlightTimes
    {
        [DataMember] public EDTOTime ActualTime { get; set; }
    }
}
