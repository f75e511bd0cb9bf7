/*
 * Keeps additional distances keyed by airport, procedure, runway and point. They can be read for
 * one combination, for one airport or all at once, updated or deleted, and Recalculate takes a
 * flight specification.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.AirportProcedure;
using SelnoTix.NavigationDatabase.Interfaces;
using System.Collections.Generic;

namespace ASInterfaces.ManagerInterfaces
{
    public interface IMAdditionalProcedureDistancesManager : IUserSpecificManager
    {
        /// <summary>
        /// This lookup takes the runway as an object; the next overload takes the runway identifier
        /// as a string instead.
        /// </summary>
        IEnumerable<IAdditionalProcedureDistance> GetAdditionalProcedureDistances(IAirport airport, string procedureIdentifier, IRunway runway, string pointIdentifier);

        IEnumerable<IAdditionalProcedureDistance> GetAdditionalProcedureDistances(IAirport airport, string procedureIdentifier, string runwayIdentifier, string pointIdentifier);

        /// <summary>
        /// Updates by the same four keys but needs a runway object; deletion works by item instead.
        /// </summary>
        void UpdateAdditionalDistance(IAirport airport, string procedureIdentifier, IRunway runway, string pointIdentifier, double distance);

        void Recalculate(IEFlightSpecification flightSpec);

        IEnumerable<IAdditionalProcedureDistance> GetAdditionalProcedureDistancesForAirport(IAirport airport);

        IEnumerable<IAdditionalProcedureDistance> GetAllAdditionalProcedureDistances();

        void DeleteAdditionalDistance(IAdditionalProcedureDistance item);
    }
}
