// Client proxy of the route generation service: routes between two airports for an aircraft,
// its equipment, the airspaces, countries and points to avoid or pass, with their remarks.
namespace SelnoTix.Foundation.ASWebServices.GenerateRouteServiceReference
{
    using System;
    using System.Runtime.Serialization;
    using System.ServiceModel;
    using System.ServiceModel.Channels;

    /// <summary>
    /// This namespace is part of the action and element names WCF builds for each operation, so it
    /// has to match the service's; a change here breaks calls without any compile error.
    /// </summary>
    [ServiceContract(Namespace = "http://selnotix.aswebservices/generateroute")]
    public interface IGenerateRouteService
    {
        /// <summary>
        /// A request-reply operation whose action name comes from the contract namespace, the
        /// interface name and the method name, so renaming either of those changes the message
        /// sent.
        /// </summary>
        [OperationContract]
        Response GetRoutes(Request request);
    }

    public class GenerateRouteServiceClient : ClientBase<IGenerateRouteService>, IGenerateRouteService
    {
        /// <summary>
        /// Binding and endpoint address come only from the caller; no constructor here reads them
        /// from configuration.
        /// </summary>
        public GenerateRouteServiceClient(Binding binding, EndpointAddress remoteAddress) : base(binding, remoteAddress)
        {
        }

        /// <summary>
        /// Forwards to the channel ClientBase builds from that binding and address, opening it on
        /// first use; service faults and communication errors surface as exceptions from this call.
        /// </summary>
        public Response GetRoutes(Request request) => Channel.GetRoutes(request);
    }

    /// <summary>
    /// With no Order set, the serializer writes members alphabetically, not in declared order, and
    /// element names follow property names, so renaming a property changes the message; the
    /// contract namespace defaults to one derived from this CLR namespace.
    /// </summary>
    [DataContract]
    public class Request
    {
        /// <summary>
        /// Value-type members here and below are always written even if never set: NumberOfRoutes
        /// goes as 0, a bool as false, an enum as its member with value 0; null references go as
        /// nil elements.
        /// </summary>
        [DataMember] public int NumberOfRoutes { get; set; }
        [DataMember] public Credentials Credentials { get; set; }
        [DataMember] public Aircraft Aircraft { get; set; }
        [DataMember] public Airport DepartureAirport { get; set; }
        [DataMember] public Airport DestinationAirport { get; set; }
        [DataMember] public FlightTime FlightTime { get; set; }
        [DataMember] public Equipment Equipment { get; set; }
        [DataMember] public AirspaceConfiguration AirspaceConfiguration { get; set; }
        [DataMember] public CountryConfiguration CountryConfiguration { get; set; }
        [DataMember] public PointConfiguration PointConfiguration { get; set; }
        [DataMember] public RouteConstraints RouteConstraints { get; set; }
        [DataMember] public FlightSpecification FlightSpecification { get; set; }
    }

    [DataContract]
    public class Credentials
    {
        [DataMember] public string CustomerName { get; set; }
    }

    /// <summary>
    /// An enum without [DataContract] is written by member name, so these names, spelling included,
    /// are the wire values; an unset category goes as L.
    /// </summary>
    public enum WakeTurbolenceCategory { L, M, H, S }

    [DataContract]
    public class Aircraft
    {
        [DataMember] public string TailNumber { get; set; }
        [DataMember] public string TypeOfAircraft { get; set; }
        [DataMember] public int TakeOfWeightInKilo { get; set; }
        [DataMember] public WakeTurbolenceCategory WakeTurbolenceCategory { get; set; }
    }

    [DataContract]
    public class Airport
    {
        [DataMember] public string Icao { get; set; }
        /// <summary>
        /// Unset coordinates go as 0 and 0, which is a real position, not a missing value.
        /// </summary>
        [DataMember] public double Latitude { get; set; }
        [DataMember] public double Longitude { get; set; }
    }

    [DataContract]
    public class Point
    {
        /// <summary>
        /// Point has Airport's members but is a separate data contract with its own name, so
        /// neither can stand in for the other in a message.
        /// </summary>
        [DataMember] public string Icao { get; set; }
        [DataMember] public double Latitude { get; set; }
        [DataMember] public double Longitude { get; set; }
    }

    [DataContract]
    public class FlightTime
    {
        /// <summary>
        /// A UTC value is written with a Z, a local one with its offset and an unspecified one with
        /// neither, so the Kind decides how the time is read; unset, it goes as DateTime.MinValue.
        /// </summary>
        [DataMember] public DateTime ScheduledTimeOfDeparture { get; set; }
    }

    [DataContract]
    public class Equipment
    {
        /// <summary>
        /// Both members stay null until set, and a null one goes as nil, not as a set of false
        /// flags.
        /// </summary>
        [DataMember] public AircraftEquipment AircraftEquipment { get; set; }
        [DataMember] public AircraftSurveillanceEquipment AircraftSurveillanceEquipment { get; set; }
    }

    [DataContract]
    public class AircraftEquipment
    {
        [DataMember] public PerformanceBasedNavigation PerformanceBasedNavigation { get; set; }
        [DataMember] public RadioAndNavEquipment RadioAndNavEquipment { get; set; }
        /// <summary>
        /// CommunicationEquipment and NavigationEquipment are free strings sent beside the
        /// structured flags; nothing here keeps the two consistent.
        /// </summary>
        [DataMember] public string CommunicationEquipment { get; set; }
        [DataMember] public DataLink DataLink { get; set; }
        [DataMember] public string NavigationEquipment { get; set; }
    }

    [DataContract]
    public class DataLink
    {
        [DataMember] public string[] DataLinkCapabilities { get; set; }
    }

    [DataContract]
    public class RadioAndNavEquipment
    {
        [DataMember] public ACARSEquipment ACARSEquipment { get; set; }
        [DataMember] public CPDLCEquipment CPDLCEquipment { get; set; }
        [DataMember] public RCPEquipment RCPEquipment { get; set; }
        [DataMember] public RTFEquipment RTFEquipment { get; set; }
        [DataMember] public bool ADF { get; set; }
        [DataMember] public bool DME { get; set; }
        [DataMember] public bool GBASLandingSystem { get; set; }
        [DataMember] public bool GNSS { get; set; }
        [DataMember] public bool HFRTF { get; set; }
        [DataMember] public bool ILS { get; set; }
        [DataMember] public bool INS { get; set; }
        [DataMember] public bool LORAN { get; set; }
        [DataMember] public bool LPV { get; set; }
        [DataMember] public bool MLS { get; set; }
        [DataMember] public bool MNPS { get; set; }
        [DataMember] public bool Other { get; set; }
        [DataMember] public bool PBN { get; set; }
        [DataMember] public bool RVSM { get; set; }
        [DataMember] public bool StandardEquipment { get; set; }
        [DataMember] public bool TACAN { get; set; }
        [DataMember] public bool UHF { get; set; }
        [DataMember] public bool VHF { get; set; }
        [DataMember] public bool VHF833Spacing { get; set; }
        [DataMember] public bool VOR { get; set; }
    }

    [DataContract]
    public class ACARSEquipment
    {
        [DataMember] public bool FMCWPRACARS { get; set; }
        [DataMember] public bool DFIS { get; set; }
        [DataMember] public bool PDC { get; set; }
    }

    [DataContract]
    public class CPDLCEquipment
    {
        [DataMember] public bool ATNVDLMode2 { get; set; }
        [DataMember] public bool FANS1AHFDL { get; set; }
        [DataMember] public bool FANS1AVDLModeA { get; set; }
        [DataMember] public bool FANS1AVDLMode2 { get; set; }
        [DataMember] public bool FANS1ASATCOMINMARSAT { get; set; }
        [DataMember] public bool FANS1ASATCOMMTSAT { get; set; }
        [DataMember] public bool FANS1ASATCOMIRDIUM { get; set; }
    }

    [DataContract]
    public class RCPEquipment
    {
        [DataMember] public bool RCP1 { get; set; }
        [DataMember] public bool RCP2 { get; set; }
        [DataMember] public bool RCP3 { get; set; }
        [DataMember] public bool RCP4 { get; set; }
        [DataMember] public bool RCP5 { get; set; }
        [DataMember] public bool RCP6 { get; set; }
        [DataMember] public bool RCP7 { get; set; }
        [DataMember] public bool RCP8 { get; set; }
        [DataMember] public bool RCP9 { get; set; }
    }

    [DataContract]
    public class RTFEquipment
    {
        [DataMember] public bool RTFSATCOMINMARSAT { get; set; }
        [DataMember] public bool RTFSATCOMMTSAT { get; set; }
        [DataMember] public bool RTFSATCOMIRDIUM { get; set; }
    }

    [DataContract]
    public class PerformanceBasedNavigation
    {
        [DataMember] public bool RNAV10 { get; set; }
        [DataMember] public bool RNAV5All { get; set; }
        [DataMember] public bool RNAV5GNSS { get; set; }
        [DataMember] public bool RNAV5DME { get; set; }
        [DataMember] public bool RNAV5VORDME { get; set; }
        [DataMember] public bool RNAV5INSOrIRS { get; set; }
        [DataMember] public bool RNAV5LoranC { get; set; }
        [DataMember] public bool RNAV2All { get; set; }
        [DataMember] public bool RNAV2GNSS { get; set; }
        [DataMember] public bool RNAV2DMEDME { get; set; }
        [DataMember] public bool RNAV2DMEDMEIRU { get; set; }
        [DataMember] public bool RNAV1All { get; set; }
        [DataMember] public bool RNAV1GNSS { get; set; }
        [DataMember] public bool RNAV1DMEDME { get; set; }
        [DataMember] public bool RNAV1DMEDMEIRU { get; set; }
        [DataMember] public bool RNP4 { get; set; }
        [DataMember] public bool RNP1All { get; set; }
        [DataMember] public bool RNP1GNSS { get; set; }
        [DataMember] public bool RNP1DME { get; set; }
        [DataMember] public bool RNP1DMEIRU { get; set; }
        [DataMember] public bool RNPApproach { get; set; }
        [DataMember] public bool RNPApproachBAROVNAV { get; set; }
        [DataMember] public bool RNPARApproachWithRF { get; set; }
        [DataMember] public bool RNPARApproachWithoutRF { get; set; }
    }

    [DataContract]
    public class AircraftSurveillanceEquipment
    {
        /// <summary>
        /// ADSCapabilities and ModeS are nested objects that stay null unless built, while ModeA
        /// and ModeAC are plain flags defaulting to false.
        /// </summary>
        [DataMember] public ADSCapabilities ADSCapabilities { get; set; }
        [DataMember] public bool ModeA { get; set; }
        [DataMember] public bool ModeAC { get; set; }
        [DataMember] public ModeS ModeS { get; set; }
    }

    [DataContract]
    public class ADSCapabilities
    {
        [DataMember] public bool ADSB1090Out { get; set; }
        [DataMember] public bool ADSB1090InOut { get; set; }
        [DataMember] public bool ADSBUATOut { get; set; }
        [DataMember] public bool ADSBUATInOut { get; set; }
        [DataMember] public bool ADSVDLMode4Out { get; set; }
        [DataMember] public bool ADSVDLMode4OutIn { get; set; }
        [DataMember] public bool ADSCFANS1A { get; set; }
        [DataMember] public bool ADSCATN { get; set; }
    }

    [DataContract]
    public class ModeS
    {
        [DataMember] public bool ModeSCapable { get; set; }
        [DataMember] public bool AircraftIdentification { get; set; }
        [DataMember] public bool PressureAltitude { get; set; }
        [DataMember] public bool ExtendedSquitterADSB { get; set; }
        [DataMember] public bool EnhancedSurveillance { get; set; }
    }

    /// <summary>
    /// Within this namespace the name Type means this enum and hides System.Type, which then needs
    /// its full name; FIR, the only member, is also what an unset Type sends.
    /// </summary>
    public enum Type { FIR }

    [DataContract]
    public class IcaoCodes
    {
        [DataMember] public string Icao { get; set; }
    }

    [DataContract]
    public class Airspace
    {
        /// <summary>
        /// Each code is wrapped in its own IcaoCodes object, so on the wire every code is an
        /// element with an Icao child rather than a bare string.
        /// </summary>
        [DataMember] public IcaoCodes[] IcaoCodes { get; set; }
        [DataMember] public Type Type { get; set; }
    }

    [DataContract]
    public class AirspaceConfiguration
    {
        /// <summary>
        /// Each Airspace item carries its own code list and Type, so several groups of codes can be
        /// avoided in one request.
        /// </summary>
        [DataMember] public Airspace[] AvoidAirspaceTypes { get; set; }
    }

    [DataContract]
    public class Country
    {
        [DataMember] public string ISO3 { get; set; }
    }

    [DataContract]
    public class CountryConfiguration
    {
        [DataMember] public Country[] AvoidCountries { get; set; }
    }

    [DataContract]
    public class PointConfiguration
    {
        [DataMember] public Point[] ViaPoints { get; set; }
        [DataMember] public Point[] AvoidPoints { get; set; }
    }

    [DataContract]
    public class RouteConstraints
    {
        [DataMember] public bool UseOrganizedTrackSystem { get; set; }
    }

    /// <summary>What a route is optimised for: its distance, or the CALVELIA cost model.</summary>
    public enum DistanceConfiguration { Distance, CALVELIA }

    [DataContract]
    public class FlightLevelConfiguration
    {
        /// <summary>
        /// MaxCruiseFlightLevel and CruiseSpeed are plain ints that go as 0 when never set, with no
        /// nullable form to mark them absent.
        /// </summary>
        [DataMember] public int MaxCruiseFlightLevel { get; set; }
    }

    public enum FlightRule { IFR, VFR, IFRTHENVFR, VFRTHENIFR }

    /// <summary>
    /// As with the other enums the names are the wire values, so N_A goes as N_A; an unset
    /// FlightRule sends IFR and an unset FlightType sends N_A.
    /// </summary>
    public enum FlightType { N_A, SCHEDULED, NON_SCHEDULED, STATE, MILITARY }

    [DataContract]
    public class FlightSpecification
    {
        /// <summary>
        /// An unset DistanceConfiguration sends Distance, its member with value 0.
        /// </summary>
        [DataMember] public DistanceConfiguration DistanceConfiguration { get; set; }
        [DataMember] public FlightLevelConfiguration FlightLevelConfiguration { get; set; }
        [DataMember] public int CruiseSpeed { get; set; }
        [DataMember] public FlightRule FlightRule { get; set; }
        [DataMember] public FlightType FlightType { get; set; }
    }

    /// <summary>The routes found, or an error message when none could be made.</summary>
    [DataContract]
    public class Response
    {
        /// <summary>
        /// A missing or nil Routes arrives as null rather than an empty array, and ErrorMessage
        /// likewise, so readers check each.
        /// </summary>
        [DataMember] public Route[] Routes { get; set; }
        [DataMember] public string ErrorMessage { get; set; }
    }

    /// <summary>
    /// One route: its ATC route string (which may start with a speed/level group such as
    /// "N0450F350 "), its air distance in nautical miles and its remarks.
    /// </summary>
    [DataContract]
    public class Route
    {
        [DataMember] public string ATCRoute { get; set; }
        [DataMember] public double AirDistance { get; set; }
        /// <summary>
        /// Remarks may be null, and so may each of its three arrays.
        /// </summary>
        [DataMember] public Remarks Remarks { get; set; }
    }

    [DataContract]
    public class Remarks
    {
        [DataMember] public Remark[] Errors { get; set; }
        [DataMember] public Remark[] Warnings { get; set; }
        [DataMember] public Remark[] Info { get; set; }
    }

    [DataContract]
    public class Remark
    {
        /// <summary>
        /// A remark holds only its description; its severity comes from which Remarks array it sits
        /// in.
        /// </summary>
        [DataMember] public string Description { get; set; }
    }
}
