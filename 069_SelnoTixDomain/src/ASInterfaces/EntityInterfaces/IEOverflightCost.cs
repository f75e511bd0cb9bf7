/*
 * Records the overflight cost of one FIR: its ICAO code, country code and name, an integer
 * distance and an ASMoney cost.
 */
using SelnoTix.Utility.ASUnits.Currency;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IEOverflightCost
    {
        string FirIcaoCode { get; set; }
        string FirCountryCode { get; set; }
        string FirCountryName { get; set; }
        int Distance { get; set; }
        ASMoney Cost { get; set; }
    }
}
