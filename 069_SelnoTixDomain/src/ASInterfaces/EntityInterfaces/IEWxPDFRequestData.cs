/*
 * Extends PDF request data with airport and FIR ICAO lists and flight level bounds as strings,
 * plus two boolean switches.
 */
namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IEWxPDFRequestData : IEPDFRequestData
    {
        string AlternAptICAOs { get; set; }

        string FIRICAOs { get; set; }

        string MinFL { get; set; }

        string MaxFL { get; set; }

        bool BoHalfSizePages { get; set; }

        string EXOPSAltAptICAOs { get; set; }

        string AdeqAptICAOs { get; set; }

        bool BoHideFIRNOTAMs { get; set; }
    }
}
