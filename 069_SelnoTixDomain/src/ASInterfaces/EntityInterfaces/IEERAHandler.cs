using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASGeometry.Primitives;
using System.Collections.Generic;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    /// <summary>
    /// Handler for en-route alternates: decision point, decision position and airport lists.
    /// </summary>
    public interface IEERAHandler  : IEFlightDataFillerHandler
    {
        /// <summary>
        /// Decision point as a geometric point.
        /// </summary>
        ASPoint GetDecisionPoint();

        /// <summary>
        /// Returns the DecisionPosition
        /// </summary>
        ICoordinate GetDecisionPosition();

        /// <summary>
        /// Returns the ERA Airports
        /// </summary>
        IEnumerable<IAirport> GetERAAirports(string searchString);

        /// <summary>
        /// Returns an enumerable of ERAAirports which should be ALWAYS used
        /// </summary>
        IEnumerable<IAirport> GetUserERAAirports(List<IAirport> airportList);
    }
}
