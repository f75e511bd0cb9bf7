/*
 * Looks up weight limits at an ASISAPoint, reports whether a point has data, and returns maximum
 * flight levels.
 */
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Pressure;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.Temperature;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IEWeightLimitationList
    {
        ASFlightLevel GetTheoreticalMaxFlightLevel();

        ASMass GetWeightLimit(ASISAPoint point);

        bool HasData(ASISAPoint p);

        /// <summary>
        /// isaDerriviation defaults to 0 when omitted.
        /// </summary>
        ASFlightLevel MaxFlightLevel(ASMass weight, int isaDerriviation = 0); 
    }
}
