// Client proxy of the flight registration service: the flights that the crew briefing holds for an
// account in a time window (each with its plan: identification, airports, route, fuel, crew, load,
// passengers, filing and upload state).
namespace SelnoTix.Foundation.ASWebServices.FlightRegistrationServiceReference
{
    using System;
    using System.Runtime.Serialization;
    using System.ServiceModel;
    using System.ServiceModel.Channels;

    /// <summary>
    /// The data classes here use DataContract without a Namespace, so their element namespace comes
    /// from the CLR namespace. Moving them to another namespace changes what the service sees.
    /// </summary>
    [ServiceContract(Namespace = "http://selnotix.aswebservices/flightregistration")]
    public interface IFlightRegistration
    {
        /// <summary>
        /// The window's DateTimes are sent with their Kind: Utc is marked Z, Local carries this
        /// machine's offset and Unspecified carries none. The same clock time can therefore mean
        /// different windows.
        /// </summary>
        [OperationContract]
        RegisteredFlight[] GetRegisteredFlights(string accountName, string userName, string password, DateTime from, DateTime to);

        /// <summary>
        /// Returns one flat FlightListItem for each flight instead of the full nested FlightPlan.
        /// </summary>
        [OperationContract]
        FlightListItem[] GetSlimRegisteredFlights(string accountName, string userName, string password, DateTime from, DateTime to);

        /// <summary>
        /// Selects one flight by ppsName and gufi. An unset Guid is sent as Guid.Empty.
        /// </summary>
        [OperationContract]
        RegisteredFlight GetRegisteredFlight(string accountName, string userName, string password, string ppsName, Guid gufi);
    }

    public class FlightRegistrationClient : ClientBase<IFlightRegistration>, IFlightRegistration
    {
        public FlightRegistrationClient(Binding binding, EndpointAddress remoteAddress) : base(binding, remoteAddress)
        {
        }

        /// <summary>
        /// Each method forwards its arguments unchanged to Channel and blocks until the reply or an
        /// exception arrives.
        /// </summary>
        public RegisteredFlight[] GetRegisteredFlights(string accountName, string userName, string password, DateTime from, DateTime to)
            => Channel.GetRegisteredFlights(accountName, userName, password, from, to);

        public FlightListItem[] GetSlimRegisteredFlights(string accountName, string userName, string password, DateTime from, DateTime to)
            => Channel.GetSlimRegisteredFlights(accountName, userName, password, from, to);

        public RegisteredFlight GetRegisteredFlight(string accountName, string userName, string password, string ppsName, Guid gufi)
            => Channel.GetRegisteredFlight(accountName, userName, password, ppsName, gufi);
    }

    [DataContract]
    public class RegisteredFlight
    {
        [DataMember] public FlightPlan FlightPlan { get; set; }
    }

    /// <summary>
    /// No DataMember sets IsRequired, so any part the reply leaves out stays null here; check each
    /// part before reading into it.
    /// </summary>
    [DataContract]
    public class FlightPlan
    {
        [DataMember] public FlightIdentification FlightIdentification { get; set; }
        [DataMember] public ScheduleFlightInformation ScheduleFlightInformation { get; set; }
        [DataMember] public RecalculationInformation RecalculationInformation { get; set; }
        [DataMember] public AircraftInformation AircraftInformation { get; set; }
        /// <summary>
        /// Every airport of the plan is in this one array and is marked by Type. Find the
        /// destination or an alternate by filtering on Type, because the code fixes no order.
        /// </summary>
        [DataMember] public Airport[] Airports { get; set; }
        [DataMember] public FlightPlanSummary FlightPlanSummary { get; set; }
        [DataMember] public AdditionalFlightPlanInformation AdditionalFlightPlanInformation { get; set; }
        [DataMember] public RouteInformation RouteInformation { get; set; }
        [DataMember] public FilingInformation FilingInformation { get; set; }
        [DataMember] public FuelInformation FuelInformation { get; set; }
        [DataMember] public CrewInformation CrewInformation { get; set; }
        [DataMember] public Load[] LoadList { get; set; }
        [DataMember] public Mass[] MassList { get; set; }
        [DataMember] public CrewBriefingInformation CrewBriefingInformation { get; set; }
    }

    [DataContract]
    public class FlightIdentification
    {
        [DataMember] public string CommercialFlightNumber { get; set; }
        /// <summary>
        /// ScheduledTimeOfDeparture is non-nullable, so an absent value reads as DateTime.MinValue,
        /// not null.
        /// </summary>
        [DataMember] public DateTime ScheduledTimeOfDeparture { get; set; }
        [DataMember] public Airport DepartureAirport { get; set; }
        [DataMember] public Airport ArrivalAirport { get; set; }
        [DataMember] public Guid Gufi { get; set; }
        [DataMember] public string IcaoFlightNumber { get; set; }
    }

    [DataContract]
    public class ScheduleFlightInformation
    {
        [DataMember] public int ScheduledFlightId { get; set; }
        [DataMember] public bool AutomaticProcessing { get; set; }
    }

    [DataContract]
    public class RecalculationInformation
    {
        [DataMember] public bool IsRecalculated { get; set; }
        [DataMember] public DateTime RecalculationTime { get; set; }
    }

    [DataContract]
    public class AircraftInformation
    {
        [DataMember] public string AircraftRegistration { get; set; }
        [DataMember] public int AircraftConfigurationId { get; set; }
    }

    /// <summary>
    /// DivertAlternate has the same value as Enroute, 4, so a test against either one matches both,
    /// and ToString may give either name.
    /// </summary>
    public enum AirportType { Origin, Destination, Alternate1, Alternate2, Enroute, DivertAlternate = Enroute }

    [DataContract]
    public class Airport
    {
        [DataMember] public string ICAOCode { get; set; }
        [DataMember] public AirportType Type { get; set; }
    }

    [DataContract]
    public class FlightPlanSummary
    {
        /// <summary>
        /// Only EstimatedOffBlockTime can show that it is absent. The other three read as
        /// DateTime.MinValue or TimeSpan.Zero when missing.
        /// </summary>
        [DataMember] public DateTime? EstimatedOffBlockTime { get; set; }
        [DataMember] public DateTime ScheduledTimeOfArrival { get; set; }
        [DataMember] public DateTime EstimatedTimeOfArrival { get; set; }
        [DataMember] public TimeSpan EstimatedEnrouteTime { get; set; }
    }

    /// <summary>
    /// NotSet is 0, so an unset TypeOfFlight is NotSet.
    /// </summary>
    public enum ATCTypeOfFlight { NotSet, Schedule, NotScheduled, General, Military, NotDefined }

    [DataContract]
    public class AdditionalFlightPlanInformation
    {
        [DataMember] public ATCTypeOfFlight TypeOfFlight { get; set; }
        [DataMember] public PassengerInformation PassengerInformation { get; set; }
        /// <summary>The flight as FLT file text, or null.</summary>
        [DataMember] public string FLTAsString { get; set; }
        [DataMember] public int GainLoss { get; set; }
    }

    public enum PassengerType { Male, Female, Child, Infant, Unknown }

    [DataContract]
    public class Passenger
    {
        [DataMember] public PassengerType Type { get; set; }
        [DataMember] public int Quantity { get; set; }
    }

    [DataContract]
    public class PassengerInformation
    {
        /// <summary>
        /// PassengerTotal is kept apart from PassengerList and is not computed from it. With Male 2
        /// and Child 1 in the list the quantities sum to 3, yet nothing here checks that the total
        /// agrees.
        /// </summary>
        [DataMember] public int PassengerTotal { get; set; }
        [DataMember] public Passenger[] PassengerList { get; set; }
    }

    [DataContract]
    public class RouteOptimization
    {
        [DataMember] public string OptimizedRoute { get; set; }
        [DataMember] public int StatusId { get; set; }
        [DataMember] public int ResultId { get; set; }
    }

    [DataContract]
    public class RouteInformation
    {
        [DataMember] public int InitialFlightLevel { get; set; }
        [DataMember] public string ASRouteKey { get; set; }
        [DataMember] public RouteOptimization RouteOptimization { get; set; }
        /// <summary>
        /// LatestRouteCalculationTime is nullable, so null means no calculation time was sent.
        /// </summary>
        [DataMember] public DateTime? LatestRouteCalculationTime { get; set; }
        [DataMember] public string RouteDescription { get; set; }
        [DataMember] public string RouteId { get; set; }
        [DataMember] public string RouteName { get; set; }
        [DataMember] public string RouteRemarks { get; set; }
        [DataMember] public string RouteSource { get; set; }
        [DataMember] public int CruiseProfileId { get; set; }
        [DataMember] public string CruiseProfileType { get; set; }
    }

    /// <summary>
    /// Undefined is 0, so a plan whose FilingStatus is never set reads as Undefined.
    /// </summary>
    public enum FilingStatus { Undefined, Filed, Acknowledged, Rejected, Cancelled }

    [DataContract]
    public class FilingInformation
    {
        [DataMember] public string ASFilingRouteKey { get; set; }
        [DataMember] public FilingStatus FilingStatus { get; set; }
        /// <summary>
        /// FilingTime is non-nullable, so an unfiled plan reads as DateTime.MinValue unless the
        /// service sends a time.
        /// </summary>
        [DataMember] public DateTime FilingTime { get; set; }
        [DataMember] public Airport[] FilingAirports { get; set; }
    }

    /// <summary>
    /// Enum members are written by name, so the mixed spellings such as STARTFUEL and TaxiA must
    /// stay exactly as they are.
    /// </summary>
    public enum FuelType { Total, Mgross, Taxi, Fuel, Taski, Fatw, Fapw, Decomp, Mre, Center, TaxiA, Fpbu, STARTFUEL, LANDINGFUEL, ZEROFUELWEIGHT, EXTRAFUEL, Alternate, CompanyDefault }

    /// <summary>
    /// Lb equals Pounds (0), Kg equals Kilograms (1) and TKg equals Tons (2), so each pair compares
    /// equal and ToString may give either name.
    /// </summary>
    public enum FuelUnit { Pounds, Kilograms, Tons, Lb = Pounds, Kg = Kilograms, TKg = Tons }

    [DataContract]
    public class Fuel
    {
        [DataMember] public FuelType Type { get; set; }
        [DataMember] public FuelUnit Unit { get; set; }
        /// <summary>
        /// EstimatedWeight is in this entry's own Unit, which may differ from
        /// FuelInformation.FuelUnit, and nothing here converts between them.
        /// </summary>
        [DataMember] public double EstimatedWeight { get; set; }
        [DataMember] public int DurationInMinutes { get; set; }
    }

    [DataContract]
    public class FuelInformation
    {
        [DataMember] public Fuel[] FuelList { get; set; }
        [DataMember] public FuelPolicy FuelPolicy { get; set; }
        [DataMember] public FuelUnit FuelUnit { get; set; }
        /// <summary>
        /// FuelTotal is a separate number and is not summed from FuelList here.
        /// </summary>
        [DataMember] public double FuelTotal { get; set; }
    }

    /// <summary>A crew member: the duty code (PIC/CMD, FO/COP, ACM, ACM2, CA1..CA6) and the person's code.</summary>
    [DataContract]
    public class Crew
    {
        /// <summary>
        /// Type is a free string rather than an enum, so any duty code the service sends is kept
        /// unchecked.
        /// </summary>
        [DataMember] public string Type { get; set; }
        [DataMember] public string Code { get; set; }
    }

    [DataContract]
    public class CrewInformation
    {
        [DataMember] public Crew[] CrewList { get; set; }
    }

    /// <summary>
    /// Cargo has the same value as Load, so the two are indistinguishable once received.
    /// </summary>
    public enum LoadType { Seats, DeadheadSeats, Male, Female, Child, Infant, Load, Payload, Cargo = Load }

    /// <summary>A load of the plan; its unit is the one the scheduled-flight service uses too.</summary>
    [DataContract]
    public class Load
    {
        [DataMember] public LoadType Type { get; set; }
        [DataMember] public RetrieveScheduledFlightServiceReference.LoadUnit Unit { get; set; }
        [DataMember] public double Value { get; set; }
    }

    /// <summary>
    /// Standard is 0, the value of an unset MassType.
    /// </summary>
    public enum MassType { Standard, PayWeight, EstZeroFuel, Pax, ActualZeroFuelWeight }

    [DataContract]
    public class Mass
    {
        [DataMember] public MassType Type { get; set; }
        /// <summary>
        /// Mass uses the same RetrieveScheduledFlightServiceReference.LoadUnit as Load, so both
        /// lists share one set of unit names.
        /// </summary>
        [DataMember] public RetrieveScheduledFlightServiceReference.LoadUnit Unit { get; set; }
        [DataMember] public double Value { get; set; }
    }

    [DataContract]
    public class CrewBriefingInformation
    {
        /// <summary>
        /// UploadTime and DownloadTime are non-nullable, so a time the reply leaves out reads as
        /// DateTime.MinValue.
        /// </summary>
        [DataMember] public DateTime UploadTime { get; set; }
        [DataMember] public DateTime DownloadTime { get; set; }
        [DataMember] public string DownloadedBy { get; set; }
        [DataMember] public string FlightLogId { get; set; }
        [DataMember] public int Id { get; set; }
    }

    /// <summary>The fuel policy of a plan: its code (1 flight time plus .. 7 manual) and value.</summary>
    [DataContract]
    public class FuelPolicy
    {
        /// <summary>
        /// Code and Value are both strings, so the policy code is not checked against any range
        /// here.
        /// </summary>
        [DataMember] public string Code { get; set; }
        [DataMember] public string Value { get; set; }
    }

    public enum MassUnit { Lb, Kg, TKg }

    public enum LoadUnit { Lb, Kg }

    /// <summary>A registered flight in short, as the flight list (111) shows it.</summary>
    [DataContract]
    public class FlightListItem
    {
        /// <summary>
        /// Many fields here share names with members that FlightPlan nests, such as Gufi,
        /// CruiseProfileId and InitialFlightLevel, but in this class they sit flat on one object.
        /// </summary>
        [DataMember] public Guid Gufi { get; set; }
        [DataMember] public int CrewBriefingId { get; set; }
        [DataMember] public bool IsRecalculated { get; set; }
        [DataMember] public bool AutomaticProcessing { get; set; }
        [DataMember] public string CommercialFlightNumber { get; set; }
        [DataMember] public string IcaoFlightNumber { get; set; }
        [DataMember] public string URFId { get; set; }
        [DataMember] public string URFMilitaryId { get; set; }
        [DataMember] public string AircraftRegistration { get; set; }
        [DataMember] public int AircraftConfigurationId { get; set; }
        [DataMember] public int CruiseProfileId { get; set; }
        [DataMember] public string CruiseProfileType { get; set; }
        [DataMember] public DateTime ScheduledTimeOfDeparture { get; set; }
        [DataMember] public string Departure { get; set; }
        [DataMember] public string Destination { get; set; }
        [DataMember] public string Alternate1 { get; set; }
        [DataMember] public string Alternate2 { get; set; }
        [DataMember] public string ATCRoute { get; set; }
        [DataMember] public string RouteName { get; set; }
        [DataMember] public int InitialFlightLevel { get; set; }
        /// <summary>
        /// CMD and COP are single strings, whereas CrewInformation holds a list of any length.
        /// </summary>
        [DataMember] public string CMD { get; set; }
        [DataMember] public string COP { get; set; }
        [DataMember] public int PassengerTotal { get; set; }
        [DataMember] public string FuelPolicyCode { get; set; }
        [DataMember] public string FuelPolicyValue { get; set; }
        [DataMember] public FuelUnit FuelUnit { get; set; }
        /// <summary>
        /// FuelTotal and CompanyFuelTotal are both read in FuelUnit, whose default Pounds (0)
        /// applies when the reply leaves it out.
        /// </summary>
        [DataMember] public double FuelTotal { get; set; }
        [DataMember] public double CompanyFuelTotal { get; set; }
        /// <summary>
        /// UploadTime and DownloadTime read as DateTime.MinValue when absent, as in
        /// CrewBriefingInformation.
        /// </summary>
        [DataMember] public DateTime UploadTime { get; set; }
        [DataMember] public DateTime DownloadTime { get; set; }
        [DataMember] public string DownloadedBy { get; set; }
    }
}
