using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.ASRoute.Entity;
using SelnoTix.RouteEditor.ViewModel.Converters;
using SelnoTix.Utility.ASErrorHandling;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.RouteEditor.ViewModel
{
    /// <summary>
    /// Wraps the calls to the legacy route database
    /// </summary>
    public class CSVFileRouteDataSaver
    {
        /// <summary>
        /// The user.
        /// </summary>
        private readonly IUser _user;


        /// <summary>
        /// The route manager.
        /// </summary>
        private readonly MRouteManager _routeManager;


        /// <summary>
        /// Initializes a new instance of the <see cref="CSVFileRouteDataSaver"/> class.
        /// </summary>
        /// <param name="user">
        /// The user.
        /// </param>
        public CSVFileRouteDataSaver(IUser user)
        {
            _user = user;
            _routeManager = ASConfiguration.EApplication.UserInstance(_user).RouteManager as MRouteManager;
        }

        /// <summary>
        /// The save routes.
        /// </summary>
        /// <param name="routes">
        /// The routes.
        /// </param>
        /// <returns>
        /// The <see cref="SaveRoutesResult"/>.
        /// </returns>
        public SaveRoutesResult SaveRoutes(IEnumerable<RouteListViewItem> routes)
        {
            // Conversion errors are caught first so they get a distinct message; every other
            // failure falls to the general handler, so SaveRoutes never throws.
            try
            {
                var legacyRoutes = new RouteListViewItemToLegacyRouteConverter();

                var legacyRoutesList = legacyRoutes.ConvertRoutes(routes).ToList();

                CompanyRoutesEditorManager.SaveAllRoutes(
                    _user,
                    CompanyRoutesEditorProgramAccessTypes.RouteEditor,
                    legacyRoutesList);

                return new SaveRoutesResult { IsSuccess = true };
            }
            catch (RouteListViewItemToLegacyRouteConverterException ex)
            {
                ASLogManager.Instance.GetLogger(typeof(CSVFileRouteDataSaver)).Debug("Error saving stored route database - error converting routes: " + ex);

                return new SaveRoutesResult
                {
                    IsSuccess = false,
                    Message = "Error saving stored route database - error converting routes",
                    Error = ex.ToString()
                };
            }
            catch (Exception ex)
            {
                ASLogManager.Instance.GetLogger(typeof(CSVFileRouteDataSaver)).Debug("Error saving stored route database: " + ex);

                return new SaveRoutesResult
                {
                    IsSuccess = false,
                    Message = "Error saving stored route database",
                    Error = ex.ToString()
                };
            }
        }


        /// <summary>
        /// The replace current route in list.
        /// </summary>
        /// <param name="allRoutes">
        /// The all routes.
        /// </param>
        /// <param name="routeListViewItem">
        /// The route list view item.
        /// </param>
        /// <returns>
        /// The <see cref="IEnumerable"/>.
        /// </returns>
        public static IEnumerable<RouteListViewItem> ReplaceCurrentRouteInList( IEnumerable<RouteListViewItem> allRoutes, RouteListViewItem routeListViewItem)
        {
            // Null input list gives null, not an empty list; callers must handle it.
            if (allRoutes == null)
            {
                return null;
            }

            if (routeListViewItem == null)
            {
                return allRoutes;
            }

            // Works on a copy so the caller's sequence is not modified.
            var allRoutesList = new List<RouteListViewItem>(allRoutes);

            var currentIndex = -1;
            // Matching is by Id; only the first match is replaced and null entries are skipped.
            for (var i = 0; i < allRoutesList.Count; i++)
            {
                var currentRouteListViewitem = allRoutesList[i];
                if (currentRouteListViewitem != null && currentRouteListViewitem.Id == routeListViewItem.Id)
                {
                    currentIndex = i;
                    break;
                }
            }

            // No route with that Id exists, so the item is appended at the end.
            if (currentIndex <0)
            {
                allRoutesList.Add(routeListViewItem);
                return allRoutesList;
            }

            // Remove then insert at the same index keeps the route's position, e.g. replacing Id 7
            // at index 2 of 5 leaves it at index 2.
            allRoutesList.RemoveAt(currentIndex);

            // Don't exceed max index after remove
            if (currentIndex > allRoutesList.Count)
            {
                currentIndex = allRoutesList.Count;
            }

            allRoutesList.Insert(currentIndex, routeListViewItem);

            return allRoutesList;
        }

        /// <summary>
        /// Replaces the current routes in list.
        /// </summary>
        /// <param name="allRoutes">All routes.</param>
        /// <param name="routeListViewItemList">The route list view item list.</param>
        /// <returns></returns>
        public static IEnumerable<RouteListViewItem> ReplaceRoutesInList(IEnumerable<RouteListViewItem> allRoutes, IEnumerable<RouteListViewItem> routeListViewItemList)
        {
            // Each replacement yields a new list, so later items in routeListViewItemList see
            // earlier replacements; duplicate Ids end with the last one.
            if (allRoutes == null)
            {
                return null;
            }

            if (routeListViewItemList == null || !routeListViewItemList.Any())
            {
                return allRoutes;
            }

            var allRoutesList = allRoutes;

            foreach (var routeListViewItem in routeListViewItemList)
            {
                allRoutesList = ReplaceCurrentRouteInList(allRoutesList, routeListViewItem);
            }

            return allRoutesList;
        }

        /// <summary>
        /// Adds the current route to list.
        /// </summary>
        /// <param name="allRoutes">All routes.</param>
        /// <param name="routeListViewItem">The route list view item.</param>
        /// <param name="navDataSet">The nav data set.</param>
        /// <returns>
        /// The <see cref="IEnumerable" />.
        /// </returns>
        public static IEnumerable<RouteListViewItem> AddCurrentRouteToList(IEnumerable<RouteListViewItem> allRoutes, RouteListViewItem routeListViewItem, INAVDataSet navDataSet )
        {
            // Adds a new version of a route starting at the nav data set's ValidFrom; the older
            // version with the same Id is closed the day before.
            if (allRoutes == null)
            {
                return null;
            }

            if (routeListViewItem == null)
            {
                return allRoutes;
            }

            var allRoutesList = new List<RouteListViewItem>(allRoutes);

            var existingRoute = allRoutesList.FirstOrDefault(i => i.Id == routeListViewItem.Id);

            if(existingRoute!= null)
            {
                // Example: ValidFrom 10 March makes the existing version valid to 9 March, so the
                // two periods do not overlap.
                existingRoute.ValidToDate = navDataSet.ValidFrom.AddDays(-1);
            }

            routeListViewItem.ValidFromDate = navDataSet.ValidFrom;

            // New Id is one more than the highest Id in the list, e.g. Ids 3, 8, 5 give 9; an
            // empty list counts as highest Id 0.
            var nextId = allRoutesList.Select(i => i.Id).DefaultIfEmpty().Max() + 1;
            routeListViewItem.Id = nextId;
            allRoutesList.Add(routeListViewItem);

            return allRoutesList;
        }
    }
}
