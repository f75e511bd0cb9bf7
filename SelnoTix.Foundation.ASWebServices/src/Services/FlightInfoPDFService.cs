/*
 * Builds flight briefing PDFs through the flight info PDF client. A request object carries the
 * user and the flight's route data, and each method spreads its fields into the client's
 * positional arguments, credentials first. The shared fields sit in FlightInfoPDFRequest, with
 * NOTAM-only and weather-only options in the two subclasses.
 */
using ASInterfaces.UserInterfaces;
using SelnoTix.Foundation.ASWebServices.FlightInfoPDFServiceReference;
using SelnoTix.Foundation.ASWebServices.Interfaces;

namespace SelnoTix.Foundation.ASWebServices.Services
{
    public class FlightInfoPDFService : WebServiceClientOwner<FlightInfoPDFClient>, IFlightInfoPDFService
    {
        public FlightInfoPDFService(FlightInfoPDFClient client) : base(client)
        {
        }

        /// <summary>
        /// The three NOTAM flags go after the EXOPS and adequate airport lists, while GetWXPDF puts
        /// its page-size flag before those lists. The order matters because the client call is
        /// positional and most of its arguments are strings, so a swap would still compile.
        /// </summary>
        public byte[] GetNOTAMPDF(IFlightInfoPDFNOTAMRequest request)
            => Client.GetNOTAMs_AdHocFlight_PDF(request.User.UserNameString, request.User.Password, request.FltName, request.STD, request.DepAPT, request.DestAPT, request.AlternAptICAOs, request.FIRICAOs, request.MinFL, request.MaxFL,
                                                request.EXOPSAltAptICAOs, request.AdeqAptICAOs, request.boHideFIRNOTAMs, request.includeUsDomesticNotams, request.includeUsTFR);

        public byte[] GetWXPDF(IFlightInfoPDFWXRequest request)
            => Client.GetWX_AdHocFlt_PDF(request.User.UserNameString, request.User.Password, request.FltName, request.STD, request.DepAPT, request.DestAPT, request.AlternAptICAOs, request.FIRICAOs, request.MinFL, request.MaxFL,
                                         request.boHalfSizePages, request.EXOPSAltAptICAOs, request.AdeqAptICAOs);
    }

    /// <summary>
    /// Every field is a string, including STD and the flight levels, so no format is checked here
    /// before sending.
    /// </summary>
    public class FlightInfoPDFRequest : IFlightInfoPDFRequest
    {
        public IUser User { get; set; }
        public string FltName { get; set; }
        public string STD { get; set; }
        public string DepAPT { get; set; }
        public string DestAPT { get; set; }
        public string AlternAptICAOs { get; set; }
        public string FIRICAOs { get; set; }
        public string MinFL { get; set; }
        public string MaxFL { get; set; }
        public string EXOPSAltAptICAOs { get; set; }
        public string AdeqAptICAOs { get; set; }
    }

    public class FlightInfoPDFNOTAMRequest : FlightInfoPDFRequest, IFlightInfoPDFNOTAMRequest
    {
        public bool boHideFIRNOTAMs { get; set; }
        public bool includeUsDomesticNotams { get; set; }
        public bool includeUsTFR { get; set; }
    }

    public class FlightInfoPDFWXRequest : FlightInfoPDFRequest, IFlightInfoPDFWXRequest
    {
        public bool boHalfSizePages { get; set; }
    }
}
