/*
 * Loads a flight specification from a full file path and passes the draft status in and out
 * through a ref string.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.ASInterfaces.StrategyInterfaces
{
    public interface IMLoadFlightSpecStrategy
    {
        IEFlightSpecification LoadFlightSpec(string fullFilePath, ref string draftFlightStatus);
    }
}
