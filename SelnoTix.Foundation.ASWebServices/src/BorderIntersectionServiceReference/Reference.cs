// Client proxy of the border intersection service: the points where a flight's route crosses
// country borders and FIR boundaries, with the route's own points, start and end.
namespace SelnoTix.Foundation.ASWebServices.BorderIntersectionServiceReference
{
    using System;
    using System.Runtime.Serialization;
    using System.ServiceModel;
    using System.ServiceModel.Channels;

    /// <summary>
    /// This is the service's only operation, and it has two error paths. A rejected request arrives
    /// as FaultException&lt;InvalidRequestFault&gt;, with ErrorMessage in Detail. Other failures
    /// come back inside a normal response, with Success false and Error filled in.
    /// </summary>
    [ServiceContract(Namespace = "http://selnotix.aswebservices/borderintersection")]
    public interface IBorderIntersection
    {
        [OperationContract]
        [FaultContract(typeof(InvalidRequestFault))]
        BorderIntersectionResponse CalculateBorderIntersection(BorderIntersectionRequest request);
    }

    /// <summary>
    /// Unlike AMEXSYClient this class is not partial. Its lifetime follows the usual ClientBase
    /// rules: close after use, abort once faulted.
    /// </summary>
    public class BorderIntersectionClient : ClientBase<IBorderIntersection>, IBorderIntersection
    {
        public BorderIntersectionClient(Binding binding, EndpointAddress remoteAddress) : base(binding, remoteAddress)
        {
        }

        public BorderIntersectionResponse CalculateBorderIntersection(BorderIntersectionRequest request) => Channel.CalculateBorderIntersection(request);
    }

    /// <summary>
    /// A DataContract with no Namespace gets a default one derived from the CLR namespace. Moving
    /// any type of this file to another namespace therefore changes its wire contract.
    /// </summary>
    [DataContract]
    public class BorderIntersectionRequest
    {
        [DataMember] public string PPSName { get; set; }
        [DataMember] public string PPSUserName { get; set; }
        [DataMember] public FlightSpecification FlightSpecification { get; set; }
        [DataMember] public bool CalculateCountryBorderIntersections { get; set; }
        [DataMember] public bool CalculateAllFIRIntersections { get; set; }
        /// <summary>
        /// The array is typed as Airspace but may hold any of the four subtypes listed as known
        /// types of Airspace.
        /// </summary>
        [DataMember] public Airspace[] FirsToCalculateIntersections { get; set; }
    }

    [DataContract]
    public class FlightSpecification
    {
        [DataMember] public string AircraftTailNumber { get; set; }
        [DataMember] public string TypeOfAircraft { get; set; }
        [DataMember] public string DepartureAirport { get; set; }
        [DataMember] public string DestinationAirport { get; set; }
        [DataMember] public string ICAOIdent { get; set; }
        /// <summary>
        /// FlightLevel is nullable, so it can be left unset, in which case it is written as a nil
        /// element.
        /// </summary>
        [DataMember] public int? FlightLevel { get; set; }
        /// <summary>
        /// A non-nullable DateTime: if the caller never sets it, DateTime.MinValue is sent.
        /// </summary>
        [DataMember] public DateTime ScheduledTimeOfDeparture { get; set; }
        [DataMember] public string ATCRoute { get; set; }
        [DataMember] public FlightCalculationSIDSTAROptions SIDSTAROptions { get; set; }
    }

    [DataContract]
    public class FlightCalculationSIDSTAROptions
    {
        [DataMember] public bool ForceUseOfProceduresIfAvailable { get; set; }
        [DataMember] public bool FullSIDSTARCalculation { get; set; }
        [DataMember] public bool IgnoreExplicitSIDSTARsInATCString { get; set; }
        [DataMember] public int SIDDistance { get; set; }
        [DataMember] public int STARDistance { get; set; }
        [DataMember] public bool UseLongestSIDSTAR { get; set; }
        [DataMember] public bool UseShortestSIDSTAR { get; set; }
        [DataMember] public bool UseStaticSIDSTARDistance { get; set; }
    }

    [DataContract]
    public class BorderIntersectionResponse
    {
        [DataMember] public IntersectionPoint[] IntersectionPoints { get; set; }
        [DataMember] public Error Error { get; set; }
        [DataMember] public bool Success { get; set; }
    }

    [DataContract]
    public class Error
    {
        [DataMember] public int ErrorCode { get; set; }
        [DataMember] public string ErrorText { get; set; }
    }

    [DataContract]
    public class InvalidRequestFault
    {
        [DataMember] public string ErrorMessage { get; set; }
    }

    /// <summary>
    /// The KnownType list is what lets the serializer accept these four subtypes wherever Airspace
    /// is declared. A subtype missing from the list fails deserialization.
    /// </summary>
    [DataContract]
    [KnownType(typeof(NationalAirspace))]
    [KnownType(typeof(FIR))]
    [KnownType(typeof(SpecialActivityAirspace))]
    [KnownType(typeof(TemporaryFlightRestrictedAirspace))]
    public class Airspace
    {
        [DataMember] public string Name { get; set; }
        [DataMember] public string Shape { get; set; }
        [DataMember] public int LowerFLLimit { get; set; }
        [DataMember] public int UpperFLLimit { get; set; }
    }

    [DataContract]
    public class NationalAirspace : Airspace
    {
        [DataMember] public string CountryCode { get; set; }
        [DataMember] public string CountryName { get; set; }
    }

    [DataContract]
    public class FIR : Airspace
    {
        [DataMember] public string ICAOCode { get; set; }
    }

    [DataContract]
    public class SpecialActivityAirspace : Airspace
    {
    }

    [DataContract]
    public class TemporaryFlightRestrictedAirspace : Airspace
    {
    }

    /// <summary>
    /// These enums carry no DataContract, so they are serialized by member name. Renaming a member,
    /// or receiving a name this side lacks, breaks deserialization. Undefined is the default value
    /// 0.
    /// </summary>
    public enum IntersectionNodeType { Undefined, Airport, Runway, SID, STAR, CountryIntersection, FirIntersection, WayPoint }

    public enum LengthUnit { Feet, Meter, Kilometer, NauticalMile }

    /// <summary>
    /// A value always comes with its Unit, so any consumer has to convert by Unit rather than
    /// assume one. For example, an Elevation in Feet and one in Meter with the same Value are
    /// different heights.
    /// </summary>
    [DataContract]
    public class Length
    {
        [DataMember] public LengthUnit Unit { get; set; }
        [DataMember] public double Value { get; set; }
    }

    [DataContract]
    public class SphericPoint
    {
        [DataMember] public Length Elevation { get; set; }
        [DataMember] public double Latitude { get; set; }
        [DataMember] public double Longitude { get; set; }
    }

    /// <summary>
    /// A response array can mix StartEndPoint, BorderIntersectionPoint and InputPoint, all declared
    /// here as known types. Callers tell them apart by runtime type or by IntersectionNodeType.
    /// </summary>
    [DataContract]
    [KnownType(typeof(StartEndPoint))]
    [KnownType(typeof(BorderIntersectionPoint))]
    [KnownType(typeof(InputPoint))]
    public class IntersectionPoint
    {
        [DataMember] public SphericPoint Coordinate { get; set; }
        [DataMember] public double DistanceFromStart { get; set; }
        [DataMember] public double Fraction { get; set; }
        [DataMember] public IntersectionNodeType IntersectionNodeType { get; set; }
    }

    [DataContract]
    public class StartEndPoint : IntersectionPoint
    {
        [DataMember] public string FIR { get; set; }
        [DataMember] public Airspace InAirspace { get; set; }
    }

    [DataContract]
    public class BorderIntersectionPoint : IntersectionPoint
    {
        /// <summary>
        /// Entry and Exit may each be any known Airspace subtype. To reach CountryCode or ICAOCode,
        /// the caller has to cast to NationalAirspace or FIR.
        /// </summary>
        [DataMember] public Airspace Entry { get; set; }
        [DataMember] public Airspace Exit { get; set; }
    }

    [DataContract]
    public class InputPoint : IntersectionPoint
    {
        [DataMember] public string CountryCode { get; set; }
        [DataMember] public string CountryName { get; set; }
        [DataMember] public string FIR { get; set; }
        [DataMember] public string Id { get; set; }
        [DataMember] public string SegmentToNextPoint { get; set; }
    }
}
