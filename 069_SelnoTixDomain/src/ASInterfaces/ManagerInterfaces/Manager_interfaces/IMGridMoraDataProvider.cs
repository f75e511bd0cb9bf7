using System.Collections.Generic;
using SelnoTix.NavigationDatabase.Interfaces;
using Microsoft.SqlServer.Types;

namespace SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces
{
    /// <summary>
    /// Terrain clearance lookup along a route, using a SqlGeography path so the overlap test runs
    /// on geographic coordinates.
    /// </summary>
    public interface IMGridMoraDataProvider
    {
        /// <summary>
        /// Returns the all the Gridmora that overlap the flight path.
        /// </summary>
        /// <param name="routePath">The flightpath.</param>
        /// <returns>The overlapping Gridmora</returns>
        /// <seealso cref="SelnoTix.NavigationDatabase.Interfaces.IEGridMora"/>
        List<IEGridMora> GetGridMoraElementsForRoutePath(SqlGeography routePath);
    }
}
