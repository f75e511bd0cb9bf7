/*
 * Saves a flight specification and its draft status string to the given full file path.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.ASInterfaces.StrategyInterfaces
{
    public interface IMSaveFlightSpecStrategy
    {
        void SaveFlightSpec(IEFlightSpecification genericFlightSpec, string fullFilePath, string draftFlightStatus);
    }
}
