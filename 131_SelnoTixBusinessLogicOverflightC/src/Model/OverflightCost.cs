/*
 * Holds one FIR's row of the overflight bill: its FIR code, country, the distance flown and the
 * cost, as filled in by the calculator's mapping.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.Currency;

namespace SelnoTix.BusinessLogic.OverflightCost.Model
{
    public class OverflightCost :IEOverflightCost
    {
        public string FirIcaoCode { get; set; }

        public string FirCountryCode { get; set; }

        public string FirCountryName { get; set; }

        public int Distance { get; set; }

        public ASMoney Cost { get; set; }
    }
}
