// The rest of the client of the GarneRix UI wrapper's ICallUIService (see Reference.cs): its contract
// and the data contracts that it sends and gets, named on the wire as the service's own
// (SelnoTix.UIWrapperService.DataContracts).
using System;
using System.Runtime.Serialization;
using System.ServiceModel;

namespace SelnoTix.Domain.ASRWAnalysis.OpenGarneRixUIServiceReference
{
    /// <summary>
    /// The client endpoint in configuration must name this ConfigurationName. The SOAP action of
    /// each call is built from the contract Namespace, the interface name and the method name, so
    /// renaming any of them stops requests from matching the service's operations.
    /// </summary>
    [ServiceContract(Namespace = "SelnoTix.GarneRixUIWrapperService", ConfigurationName = "OpenGarneRixUIServiceReference.ICallUIService")]
    public interface ICallUIService
    {
        [OperationContract]
        OpenUIResponse OpenGarneRixUI(OpenUIRequest req);

        /// <summary>
        /// Takes no input and returns the service's answer. If the service is unreachable or
        /// faults, the WCF client raises an exception rather than returning false, so callers that
        /// probe with it must catch.
        /// </summary>
        [OperationContract]
        bool AliveGarneRixUI();
    }

    /// <summary>
    /// No member sets an Order, so DataContractSerializer writes members alphabetically by name.
    /// Renaming a property changes both its element name and its position on the wire, and the
    /// service would no longer read it.
    /// </summary>
    [DataContract(Name = "OpenUIRequest", Namespace = Contracts.Namespace)]
    public class OpenUIRequest
    {
        [DataMember] public RWAFlightSpecification FlightSpecification { get; set; }
        [DataMember] public FlightTimes Times { get; set; }
        /// <summary>
        /// An unset flag is sent as false.
        /// </summary>
        [DataMember] public bool EnableEnrouteButton { get; set; }
    }

    [DataContract(Name = "OpenUIResponse", Namespace = Contracts.Namespace)]
    public class OpenUIResponse
    {
        /// <summary>
        /// All five fields come from the service. A caller reads them together rather than assuming
        /// one implies another.
        /// </summary>
        [DataMember] public bool IsValid { get; set; }
        [DataMember] public string Error { get; set; }
        [DataMember] public bool Cancelled { get; set; }
        [DataMember] public string Message { get; set; }
        [DataMember] public RWACalculationResult CalculationResult { get; set; }
    }

    [DataContract(Name = "RWAFlightSpecification", Namespace = Contracts.Namespace)]
    public class RWAFlightSpecification
    {
        [DataMember] public Guid FlightSpecGuid { get; set; }
        [DataMember] public string FlightNumber { get; set; }
        [DataMember] public User User { get; set; }
        [DataMember] public Airport DepartureAirport { get; set; }
        [DataMember] public Airport DestinationAirport { get; set; }
        /// <summary>
        /// An airport left null is still written as a nil element, because EmitDefaultValue is not
        /// turned off.
        /// </summary>
        [DataMember] public Airport ALT1 { get; set; }
        [DataMember] public Airport ALT2 { get; set; }
        [DataMember] public Airport DALT { get; set; }
        [DataMember] public Aircraft Acft { get; set; }
    }

    [DataContract(Name = "User", Namespace = Contracts.Namespace)]
    public class User
    {
        [DataMember] public string UserName { get; set; }
        [DataMember] public string Password { get; set; }
        [DataMember] public Account Account { get; set; }
    }

    [DataContract(Name = "Account", Namespace = Contracts.Namespace)]
    public class Account
    {
        [DataMember] public string AccountICAO { get; set; }
    }

    [DataContract(Name = "Airport", Namespace = Contracts.Namespace)]
    public class Airport
    {
        [DataMember] public string ICAOCode { get; set; }
        [DataMember] public WeatherConditions Weather { get; set; }
    }

    [DataContract(Name = "Aircraft", Namespace = Contracts.Namespace)]
    public class Aircraft
    {
        [DataMember] public string TailNumber { get; set; }
        [DataMember] public string Type { get; set; }
        [DataMember] public string Engine { get; set; }
    }

    [DataContract(Name = "FlightTimes", Namespace = Contracts.Namespace)]
    public class FlightTimes
    {
        /// <summary>
        /// DataContractSerializer keeps the DateTime Kind on the wire: UTC values carry a Z and
        /// local values carry an offset. The Kind set here therefore decides how the service reads
        /// the instant.
        /// </summary>
        [DataMember] public DateTime ScheduledTimeOfDeparture { get; set; }
        [DataMember] public DateTime EstimatedTimeOfArrival { get; set; }
        /// <summary>
        /// A duration travels as a value plus its unit. For example, ninety minutes is sent as
        /// Value 90 with Unit Minutes, or as 1.5 with Hours.
        /// </summary>
        [DataMember] public Time Alternate1Time { get; set; }
        [DataMember] public Time Alternate2Time { get; set; }
    }

    [DataContract(Name = "Time", Namespace = Contracts.Namespace)]
    public class Time
    {
        /// <summary>
        /// Value is interpreted only together with Unit.
        /// </summary>
        [DataMember] public double Value { get; set; }
        [DataMember] public TimeUnit Unit { get; set; }
    }

    [DataContract(Name = "WeatherConditions", Namespace = Contracts.Namespace)]
    public class WeatherConditions
    {
        [DataMember] public double Temperature { get; set; }
        [DataMember] public int WindDirection { get; set; }
        [DataMember] public Speed WindSpeed { get; set; }
        [DataMember] public int WindComponent { get; set; }
        [DataMember] public Pressure QNH { get; set; }
    }

    [DataContract(Name = "Pressure", Namespace = Contracts.Namespace)]
    public class Pressure
    {
        [DataMember] public double Value { get; set; }
        [DataMember] public PressureUnit Unit { get; set; }
    }

    [DataContract(Name = "Speed", Namespace = Contracts.Namespace)]
    public class Speed
    {
        [DataMember] public double Value { get; set; }
        [DataMember] public SpeedUnit Unit { get; set; }
    }

    /// <summary>
    /// With DataContract on an enum, only members marked EnumMember can be serialized. Their names,
    /// not their numbers, go on the wire, so reordering members is harmless but renaming them
    /// breaks the exchange.
    /// </summary>
    [DataContract(Name = "TimeUnit", Namespace = Contracts.Namespace)]
    public enum TimeUnit { [EnumMember] Seconds, [EnumMember] Minutes, [EnumMember] Hours }

    [DataContract(Name = "PressureUnit", Namespace = Contracts.Namespace)]
    public enum PressureUnit { [EnumMember] Hectopascal, [EnumMember] InchOfMercury }

    [DataContract(Name = "SpeedUnit", Namespace = Contracts.Namespace)]
    public enum SpeedUnit { [EnumMember] Knots, [EnumMember] MetersSecond, [EnumMember] KilometersHour }

    [DataContract(Name = "WeightUnit", Namespace = Contracts.Namespace)]
    public enum WeightUnit { [EnumMember] Pound, [EnumMember] Kilogram, [EnumMember] Tonnes }

    /// <summary>
    /// Which airport of the flight a result is for; the service calls the departure "Dep".
    /// </summary>
    [DataContract(Name = "KindOfAirport", Namespace = Contracts.Namespace)]
    public enum KindOfAirport
    {
        /// <summary>
        /// The wire name is Dep while the C# name is Departure. The C# name can change freely, but
        /// the Value string must stay as it is.
        /// </summary>
        [EnumMember(Value = "Dep")] Departure,
        [EnumMember] Dest,
        [EnumMember] Alt1,
        [EnumMember] Alt2,
        [EnumMember] Dalt,
        [EnumMember] NotAValue
    }

    /// <summary>
    /// Every data contract in this file points at this one constant, so their namespaces cannot
    /// drift apart. Elements in a namespace the service does not expect are not matched, and their
    /// values arrive as null or default.
    /// </summary>
    internal static class Contracts
    {
        internal const string Namespace = "http://schemas.datacontract.org/2004/07/SelnoTix.UIWrapperService.DataContracts";
    }
}
