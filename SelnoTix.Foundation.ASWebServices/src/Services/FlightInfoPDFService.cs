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

        public byte[] GetNOTAMPDF(IFlightInfoPDFNOTAMRequest r)
            => Client.GetNOTAMs_AdHocFlight_PDF(r.User.UserNameString, r.User.Password, r.FltName, r.STD, r.DepAPT, r.DestAPT, r.AlternAptICAOs, r.FIRICAOs, r.MinFL, r.MaxFL,
                                                r.EXOPSAltAptICAOs, r.AdeqAptICAOs, r.boHideFIRNOTAMs, r.includeUsDomesticNotams, r.includeUsTFR);

        public byte[] GetWXPDF(IFlightInfoPDFWXRequest r)
            => Client.GetWX_AdHocFlt_PDF(r.User.UserNameString, r.User.Password, r.FltName, r.STD, r.DepAPT, r.DestAPT, r.AlternAptICAOs, r.FIRICAOs, r.MinFL, r.MaxFL,
                                         r.boHalfSizePages, r.EXOPSAltAptICAOs, r.AdeqAptICAOs);
    }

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
