/*
 * Proposes standard alternate airports for a flight and recalculates them.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;
using System.Collections.Generic;

namespace ASInterfaces.ManagerInterfaces
{
    public interface IMStandardAlternateManager : IUserSpecificManager
    {
        IEnumerable<IEStandardAlternateProposal> GetStandardAlternateAirports(IEFlightSpecification flightSpec);
        /// <summary>
        /// Both previous destination airports default to null when the caller leaves them out.
        /// </summary>
        void Recalculate(IEFlightSpecification iFlightSpec, IAirport lastDestinationAirportUsedForStandardAlternate = null, IAirport lastDestinationAirportUsedForStandardAlternate2 = null);
    }
}
