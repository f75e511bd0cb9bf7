// Stand-in for the routes-fetcher client library (REST, not to be had here): the request model
// that 137's RouteService fills, and a client that posts it as JSON to .../api/routes of the
// routes-fetcher service (its stand-in runs in stubs/ASWebServicesStandIn) and reads the routes
// stored for the city pair. Failures come as 125's RoutesFetcherException.
using System;
using System.IO;
using System.Net;
using System.Text;
using Newtonsoft.Json;
using SelnoTix.RoutesFetcher.Client.Exceptions;

namespace SelnoTix.RoutesFetcher.Client
{
    public class RoutesFetcherClient
    {
        private readonly string m_BaseAddress;

        /// <param name="baseAddress">The service's root, e.g. http://127.0.0.1:8740/RoutesFetcher/</param>
        public RoutesFetcherClient(string baseAddress)
        {
            m_BaseAddress = baseAddress.TrimEnd('/') + "/";
        }

        public RoutesResponse GetRoutes(RoutesRequest request)
        {
            try
            {
                using (var client = new WebClient { Encoding = Encoding.UTF8 })
                {
                    client.Headers[HttpRequestHeader.ContentType] = "application/json";
                    return JsonConvert.DeserializeObject<RoutesResponse>(client.UploadString(m_BaseAddress + "api/routes", JsonConvert.SerializeObject(request)));
                }
            }
            catch (WebException e)
            {
                string message = e.Message;
                if (e.Response != null)
                    using (var reader = new StreamReader(e.Response.GetResponseStream(), Encoding.UTF8))
                        message = JsonConvert.DeserializeObject<ErrorAnswer>(reader.ReadToEnd())?.Message ?? message;
                throw new RoutesFetcherException(message, e);
            }
        }
    }

    internal class ErrorAnswer
    {
        public string Message { get; set; }
    }

    public class RoutesRequest
    {
        public Airport DepartureAirport { get; set; }
        public Airport DestinationAirport { get; set; }
        public Aircraft Aircraft { get; set; }
        public FlightSpecification FlightSpecification { get; set; }
        public FlightTime FlightTime { get; set; }
        public Equipment Equipment { get; set; }
    }

    public class RoutesResponse
    {
        public RoutesFetcherRoute[] Routes { get; set; }
    }

    public class RoutesFetcherRoute
    {
        public string DepartureAirport { get; set; }
        public string DestinationAirport { get; set; }
        public string AtcRoute { get; set; }
        public double DistanceInNauticalMiles { get; set; }
    }

    public class Airport
    {
        public string Icao { get; set; }
    }

    public enum WakeTurbulence { LowDensity, Medium, HighDensity, Superintense }

    public class Aircraft
    {
        public string TypeOfAircraft { get; set; }
        public string Registration { get; set; }
        public string Address { get; set; }
        public string OperatorIdentifier { get; set; }
        public int TakeOffMassInKilograms { get; set; }
        public WakeTurbulence WakeTurbulenceCategory { get; set; }
    }

    public enum FlightRule { IFR, VFR, Y, Z }

    public enum FlightType { Scheduled, NotScheduled, General, Military, Other }

    public class FlightLevelConfiguration
    {
        public int MinCruiseFlightLevel { get; set; }
        public int MaxCruiseFlightLevel { get; set; }
    }

    public class FlightSpecification
    {
        public int CruiseSpeed { get; set; }
        public FlightType FlightType { get; set; }
        public FlightRule FlightRule { get; set; }
        public FlightLevelConfiguration FlightLevelConfiguration { get; set; }
    }

    public class FlightTime
    {
        public DateTime ScheduledTimeOfDeparture { get; set; }
    }

    public class Equipment
    {
        public AircraftEquipment AircraftEquipment { get; set; }
        public AircraftSurveillanceEquipment AircraftSurveillanceEquipment { get; set; }
    }

    public class DatalinkCapabilities
    {
        public string[] Capabilities { get; set; }
    }

    public class AircraftEquipment
    {
        public PerformanceBasedNavigation PerformanceBasedNavigation { get; set; }
        public RadioAndNavEquipment RadioAndNavEquipment { get; set; }
        public string NavigationEquipment { get; set; }
        public string CommunicationEquipment { get; set; }
        public DatalinkCapabilities Datalink { get; set; }
    }

    public class PerformanceBasedNavigation
    {
        public bool Rnav10 { get; set; }
        public bool Rnav5_All { get; set; }
        public bool Rnav5_GNSS { get; set; }
        public bool Rnav5_DME { get; set; }
        public bool Rnav5_VORDME { get; set; }
        public bool Rnav5_INS_Or_IRS { get; set; }
        public bool Rnav5_LoranC { get; set; }
        public bool Rnav2_All { get; set; }
        public bool Rnav2_GNSS { get; set; }
        public bool Rnav2_DMEDME { get; set; }
        public bool Rnav2_DMEDMEIRU { get; set; }
        public bool Rnav1_All { get; set; }
        public bool Rnav1_GNSS { get; set; }
        public bool Rnav1_DMEDME { get; set; }
        public bool Rnav1_DMEDMEIRU { get; set; }
        public bool Rnp4 { get; set; }
        public bool Rnp1_All { get; set; }
        public bool Rnp1_GNSS { get; set; }
        public bool Rnp1_DME { get; set; }
        public bool Rnp1_DMEIRU { get; set; }
        public bool Rnp_Approach { get; set; }
        public bool Rnp_Approach_BAROVNAV { get; set; }
        public bool Rnp_AR_Approach_WithRF { get; set; }
        public bool Rnp_AR_Approach_WithoutRF { get; set; }
    }

    public class RadioAndNavEquipment
    {
        public RCPEquipment RcpEquipment { get; set; }
        public ACARSEquipment AcarsEquipment { get; set; }
        public CPDLCEquipment CpdlcEquipment { get; set; }
        public RTFEquipment RtfEquipment { get; set; }
        public bool Adf { get; set; }
        public bool Dme { get; set; }
        public bool GbasLandingSystem { get; set; }
        public bool Gnss { get; set; }
        public bool Hfrtf { get; set; }
        public bool Ils { get; set; }
        public bool Ins { get; set; }
        public bool Loran { get; set; }
        public bool Lpv { get; set; }
        public bool Mls { get; set; }
        public bool Mnps { get; set; }
        public bool Other { get; set; }
        public bool Pbn { get; set; }
        public bool Rvsm { get; set; }
        public bool StandardEquipment { get; set; }
        public bool Tacan { get; set; }
        public bool Uhf { get; set; }
        public bool Vhf { get; set; }
        public bool Vhf833Spacing { get; set; }
        public bool Vor { get; set; }
    }

    public class RCPEquipment
    {
        public bool Rcp1 { get; set; }
        public bool Rcp2 { get; set; }
        public bool Rcp3 { get; set; }
        public bool Rcp4 { get; set; }
        public bool Rcp5 { get; set; }
        public bool Rcp6 { get; set; }
        public bool Rcp7 { get; set; }
        public bool Rcp8 { get; set; }
        public bool Rcp9 { get; set; }
    }

    public class RTFEquipment
    {
        public bool SATCOM_INMARSAT { get; set; }
        public bool SATCOM_MTSAT { get; set; }
        public bool SATCOM_IRDIUM { get; set; }
    }

    public class ACARSEquipment
    {
        public bool FMCWPR { get; set; }
        public bool DFIS { get; set; }
        public bool PDC { get; set; }
    }

    public class CPDLCEquipment
    {
        public bool Atn_VDL_Mode2 { get; set; }
        public bool Fans1a_HFDL { get; set; }
        public bool Fans1a_VDL_ModeA { get; set; }
        public bool Fans1a_VDL_Mode2 { get; set; }
        public bool Fans1a_SATCOM_INMARSAT { get; set; }
        public bool Fans1a_SATCOM_MTSAT { get; set; }
        public bool Fans1a_SATCOM_IRDIUM { get; set; }
    }

    public class AircraftSurveillanceEquipment
    {
        public ADSCapabilities AdsCapabilities { get; set; }
        public bool ModeA { get; set; }
        public bool ModeAC { get; set; }
        public AircraftModeSCapabilities ModeS { get; set; }
    }

    public class ADSCapabilities
    {
        public bool Adsb_1090_Out { get; set; }
        public bool Adsb_1090_InOut { get; set; }
        public bool Adsb_UAT_Out { get; set; }
        public bool Adsb_UAT_InOut { get; set; }
        public bool Adsb_VDL_Mode4_Out { get; set; }
        public bool Adsb_VDL_Mode4_OutIn { get; set; }
        public bool Adsc_FANS1A { get; set; }
        public bool Adsc_ATN { get; set; }
    }

    public class AircraftModeSCapabilities
    {
        public bool ModeSCapable { get; set; }
        public bool AircraftIdentification { get; set; }
        public bool PressureAltitude { get; set; }
        public bool ExtendedSquitterADSB { get; set; }
        public bool EnhancedSurveillance { get; set; }
    }
}
