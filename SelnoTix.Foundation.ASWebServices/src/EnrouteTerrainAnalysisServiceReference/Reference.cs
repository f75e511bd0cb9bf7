// Client proxy of the GarneRix en-route terrain analysis service (drift-down and decompression
// escape): the request with the flight, its escape airports and options, the report in return.
namespace SelnoTix.Foundation.ASWebServices.EnrouteTerrainAnalysisServiceReference
{
    using System;
    using System.ServiceModel;
    using System.ServiceModel.Channels;

    /// <summary>
    /// None of the data classes below have DataContract, so the serializer includes every public
    /// read-write property by name, and it writes enums by member name. Renaming a property or an
    /// enum member therefore changes what is sent.
    /// </summary>
    [ServiceContract(Namespace = "http://selnotix.aswebservices/enrouteterrainanalysis")]
    public interface IEnrouteTerrainAnalysisService
    {
        /// <summary>
        /// Service errors arrive as FaultException&lt;ValidationFault&gt; or
        /// FaultException&lt;GarneRixFault&gt;, with the text in Detail.Message. Any other fault
        /// arrives as a FaultException without those details.
        /// </summary>
        [OperationContract]
        [FaultContract(typeof(ValidationFault))]
        [FaultContract(typeof(GarneRixFault))]
        TerrainAnalysisResponse CalculateEnrouteTerrainAnalysis(CalculateEnrouteTerrainAnalysisRequest request);
    }

    public class EnrouteTerrainAnalysisServiceClient : ClientBase<IEnrouteTerrainAnalysisService>, IEnrouteTerrainAnalysisService
    {
        public EnrouteTerrainAnalysisServiceClient(Binding binding, EndpointAddress remoteAddress) : base(binding, remoteAddress)
        {
        }

        /// <summary>
        /// Blocking call; the two declared faults and any transport errors are thrown from here.
        /// </summary>
        public TerrainAnalysisResponse CalculateEnrouteTerrainAnalysis(CalculateEnrouteTerrainAnalysisRequest request) => Channel.CalculateEnrouteTerrainAnalysis(request);
    }

    public class CalculateEnrouteTerrainAnalysisRequest
    {
        public DecompressionProfile DecompressionProfile { get; set; }
        public CalcParms OverrideParameters { get; set; }
        public EscapeAndDriftdownAirport[] EscapeAirports { get; set; }
        public Flight FlightInformation { get; set; }
    }

    /// <summary>
    /// Error is an ordinary string in a normal reply and is separate from the two faults, so a call
    /// that returns normally does not by itself show that Error is empty.
    /// </summary>
    public class TerrainAnalysisResponse
    {
        public string PilotReport { get; set; }
        public string PlanningReport { get; set; }
        public string Message { get; set; }
        public string Error { get; set; }
        public Weight MaxTakeOffWeight { get; set; }
    }

    public class ValidationFault
    {
        public string Message { get; set; }
    }

    public class GarneRixFault
    {
        public string Message { get; set; }
    }

    public class DecompressionProfile
    {
        public int PaxOxygenSystemTotalMinutes { get; set; }
        /// <summary>
        /// Each Step pairs an Altitude, a plain double with no unit field, with a number of
        /// Minutes.
        /// </summary>
        public Step[] Steps { get; set; }
    }

    public class Step
    {
        public double Altitude { get; set; }
        public int Minutes { get; set; }
    }

    public class CalcParms
    {
        public DepressMandatory IsDepressMandatory { get; set; }
        public DriftDownMethod Method { get; set; }
        public ParmType Type { get; set; }
        public int MaxAltDistDepress { get; set; }
        public int MaxAltDistEngineInop { get; set; }
    }

    /// <summary>
    /// NoValue is 0, the default of an unset property, so a new CalcParms sends NoValue for
    /// IsDepressMandatory, Method and Type unless they are set.
    /// </summary>
    public enum DepressMandatory { NoValue, False, True }

    public enum DriftDownMethod { NoValue, One, Two, Optimum }

    public enum ParmType { NoValue, Depress, EngineInop, Combined, Split }

    /// <summary>
    /// Both is 0, so an airport whose Applicability is never set is sent as Both.
    /// </summary>
    public enum Applicability { Both, Driftdown, OxygenEscape }

    public enum TimeUnit { Seconds, Minutes, Hours }

    public enum SpeedUnit { Knots, Mach, Kilometer }

    /// <summary>
    /// Pound is 0, so a Weight built without a Unit, for example Value 70000, is sent as 70000
    /// pounds.
    /// </summary>
    public enum WeightUnit { Pound, Kilogram }

    public class EscapeAndDriftdownAirport
    {
        public Airport Airport { get; set; }
        public Applicability Applicability { get; set; }
        public bool Preferred { get; set; }
        public Tuple<DateTime, DateTime>[] TimeException { get; set; }
    }

    public class Airport
    {
        public string ICAOCode { get; set; }
        public double Elevation { get; set; }
        public SphericPoint ReferencePosition { get; set; }
    }

    public class SphericPoint
    {
        public double Elevation { get; set; }
        public double Latitude { get; set; }
        public double Longitude { get; set; }
    }

    public class Flight
    {
        public AircraftWeights AircraftWeights { get; set; }
        public PathwayData PathwayData { get; set; }
        public FlightSpecification Specification { get; set; }
    }

    public class AircraftWeights
    {
        public Weight MaxTakeOffWeight { get; set; }
    }

    public class PathwayData
    {
        public DataPoint[] DestinationData { get; set; }
    }

    public class DataPoint
    {
        public FlightData FlightData { get; set; }
        public FuelData FuelData { get; set; }
        /// <summary>
        /// MetrologicalData is matched by that exact spelling.
        /// </summary>
        public MeteorologicalData[] MetrologicalData { get; set; }
        public WaypointData WaypointData { get; set; }
    }

    public class FlightData
    {
        /// <summary>
        /// FlightData.FlightLevel is a double, while MeteorologicalData.FlightLevel is an int, so
        /// comparing the two needs a conversion.
        /// </summary>
        public double FlightLevel { get; set; }
        public Time AccumulatedTime { get; set; }
        public Speed TrueAirSpeed { get; set; }
    }

    public class FuelData
    {
        public Weight RemainingFuel { get; set; }
    }

    public class MeteorologicalData
    {
        public int FlightLevel { get; set; }
        public double Temperature { get; set; }
        public double WindDirection { get; set; }
        public Speed WindVelocity { get; set; }
    }

    public class WaypointData
    {
        public string WaypointId { get; set; }
        public string WaypointName { get; set; }
        public double Latitude { get; set; }
        public double Longitude { get; set; }
    }

    public class Time
    {
        public double Value { get; set; }
        public TimeUnit Unit { get; set; }
    }

    public class Speed
    {
        public double Value { get; set; }
        public SpeedUnit Unit { get; set; }
    }

    /// <summary>
    /// Time, Speed and Weight each pair a Value with a Unit, and nothing here converts between
    /// units. A Value must always be read together with its Unit.
    /// </summary>
    public class Weight
    {
        public double Value { get; set; }
        public WeightUnit Unit { get; set; }
    }

    public class FlightSpecification
    {
        /// <summary>
        /// Gufi is a non-nullable Guid, so an unset flight sends Guid.Empty.
        /// </summary>
        public Guid Gufi { get; set; }
        public Account Account { get; set; }
        public string DispatcherName { get; set; }
        public Airport DepartureAirport { get; set; }
        public Airport DestinationAirport { get; set; }
        public string FLTNumber { get; set; }
        /// <summary>
        /// DateTime values are serialized with their Kind: Utc adds a Z, Local adds the machine's
        /// offset and Unspecified adds neither. Set the Kind the same way on both times.
        /// </summary>
        public DateTime DepartureTime { get; set; }
        public DateTime EstimatedDepartureTime { get; set; }
        public Aircraft Aircraft { get; set; }
    }

    public class Account
    {
        public string AccountICAO { get; set; }
    }

    public class Aircraft
    {
        public string AircraftTailNumber { get; set; }
        public string AircraftTypeName { get; set; }
        public string EngineType { get; set; }
        public double FuelBias { get; set; }
        /// <summary>
        /// AircraftWeightUnit is a separate field from the Unit carried by each Weight, and it
        /// defaults to Pound when unset.
        /// </summary>
        public WeightUnit AircraftWeightUnit { get; set; }
    }
}
