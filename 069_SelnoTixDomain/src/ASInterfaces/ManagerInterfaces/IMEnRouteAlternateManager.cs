/*
 * Proposes en-route alternate airports for a flight, checks them through a handler that returns an
 * int, and recalculates using the same handler.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using System.Collections.Generic;
using ASInterfaces.UserInterfaces;

namespace ASInterfaces.ManagerInterfaces
{
    public interface IMEnRouteAlternateManager : IUserSpecificManager
    {
        IEnumerable<IEEnRouteAlternateProposal> GetEnRouteAlternateAirports(IEFlightSpecification flightSpec);

        int IsEnRouteAlternateValid(IEFlightSpecification iFlightSpec, IEERAHandler iERAHandler);

        void Recalculate(IEFlightSpecification iFlightSpec, IEERAHandler iERAHandler);
    }
}
