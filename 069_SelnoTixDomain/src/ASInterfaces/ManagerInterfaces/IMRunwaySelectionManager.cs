/*
 * Runway selection contract for a flight specification: it reads the selections, applies preferred
 * runways and can overwrite earlier choices, reads the no-use SID/STAR flag, and recalculates.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using ASInterfaces.ManagerInterfaces;
using System.Collections.Generic;

namespace ASInterfaces.ManagerInterfaces
{
    public interface IMRunwaySelectionManager : IUserSpecificManager, IManager
    {
        IEnumerable<IERunwaySelection> GetRunwaySelections(IEFlightSpecification iFlightSpec);
        bool GetPreferredRunways(IEFlightSpecification flightSpec, bool overWritePrevSelectedRunways);
        bool GetNoUseSidStars(IEFlightSpecification flightSpecification);
        void Recalculate(IEFlightSpecification iFlightSpec);
    }
}
