/*
 * Computes overflight cost for an ATC route between two airports at an initial flight level, for
 * an aircraft type and a weight in pounds, in a given currency. Initialize supplies the lookup
 * service, a connection, a package and a log path.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.NavLookup;
using SelnoTix.Utility.ASUnits.Currency;

namespace SelnoTix.Domain.ASInterfaces
{
    public interface IOverflightCostCalculator
    {
        IFlightCostResult CalculateOverflightCost(string dep, string dest, int initialFlightlevel, string atcRoute, string aircraftType, int mtowLbs, ICurrencyUnit currency);

        void Initialize(IPPS8NavLookupService service, string connectionString, string ofcPackage, string logPath);
    }
}
