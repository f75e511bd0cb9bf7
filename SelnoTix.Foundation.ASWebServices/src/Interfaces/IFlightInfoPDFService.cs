using System;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Foundation.ASWebServices.Interfaces
{
    public interface IFlightInfoPDFServiceFactory
    {
        IFlightInfoPDFService GetFlightInfoPDFService();
    }

    public interface IFlightInfoPDFService : IDisposable
    {
        byte[] GetNOTAMPDF(IFlightInfoPDFNOTAMRequest request);
        byte[] GetWXPDF(IFlightInfoPDFWXRequest request);
    }

    /// <summary>
    /// The flight that a briefing PDF is made for. Airport and FIR lists are ICAO codes written one
    /// after the other; STD is yyyyMMddHHmm.
    /// </summary>
    public interface IFlightInfoPDFRequest
    {
        IUser User { get; set; }
        string FltName { get; set; }
        string STD { get; set; }
        string DepAPT { get; set; }
        string DestAPT { get; set; }
        string AlternAptICAOs { get; set; }
        string FIRICAOs { get; set; }
        string MinFL { get; set; }
        string MaxFL { get; set; }
        string EXOPSAltAptICAOs { get; set; }
        string AdeqAptICAOs { get; set; }
    }

    public interface IFlightInfoPDFNOTAMRequest : IFlightInfoPDFRequest
    {
        bool boHideFIRNOTAMs { get; set; }
        bool includeUsDomesticNotams { get; set; }
        bool includeUsTFR { get; set; }
    }

    public interface IFlightInfoPDFWXRequest : IFlightInfoPDFRequest
    {
        bool boHalfSizePages { get; set; }
    }
}
