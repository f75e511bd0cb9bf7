/*
 * Extends the PDF request fields with NOTAM options. Airport and FIR lists and the flight-level
 * bounds are all strings. Flags cover hiding FIR NOTAMs and including US domestic NOTAMs and US
 * TFRs.
 */
namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IENotamPDFRequestData : IEPDFRequestData
    {
        string AlternAptICAOs { get; set; }
        string FIRICAOs { get; set; }
        string MinFL { get; set; }
        string MaxFL { get; set; }
        string EXOPSAltAptICAOs { get; set; }
        string AdeqAptICAOs { get; set; }
        bool BoHideFIRNOTAMs { get; set; }
        bool IncludeUsDomesticNotams { get; set; }
        bool IncludeUsTFR { get; set; }
    }
}
