/*
 * Supplies standard routes by reading the SRS items of type "APTAPT" from the most recent valid
 * installed NAV data set for the given time. Each item is converted into the legacy clsStoredRoute
 * shape.
 */
#region

using System;
using System.Collections.Generic;
using SelnoTix.Domain.ASNAV;
using SelnoTix.Domain.ASLocation;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.StoredRoutesFoundation;
using SelnoTix.Utility.ASErrorHandling;

#endregion

namespace SelnoTix.Domain.ASRoute
{
  public class MStandardRouteSQLAdapter : IMRouteFoundationAdapter
  {
    #region Implementation of IRouteFoundationAdapter

    /// <summary>
    /// forceLoad is ignored, and every call reloads the routes from the NAV data.
    /// </summary>
    public IEnumerable<clsStoredRoute> LoadAllRoutes(bool forceLoad, DateTime time)
    {
      return DoLoadRoutes(time);
    }

    private IEnumerable<clsStoredRoute> DoLoadRoutes(DateTime time)
    {
      var mostRecentRouteResult = SelnoTix.Domain.ASNAV.NAVDataHelper
              .Instance(ASConfiguration.EApplication.GenericInstance
                                       .ApplicationSettings
                                       .GetInstalledNAV2Data()
                                       .GetMostRecentValidNAVDataSet(time, true))
              .GetAllSRSItemsByType("APTAPT");

      List<clsStoredRoute> ret = new List<clsStoredRoute>();
      foreach (var item in mostRecentRouteResult)
      {
        // Null items convert to null and are skipped, so the list can hold fewer routes than the
        // source.
        var legacyItem = ConvertToLegacyItem(item);
        if (legacyItem != null)
          ret.Add(legacyItem);
      }

      return ret;
    }


    private clsStoredRoute ConvertToLegacyItem(ESRSData srsRouteItem)
    {
      if (srsRouteItem == null)
        return null;

      // Only the end points, the flight-level band and the route text are copied across.
      clsStoredRoute ret = new clsStoredRoute
      {
        Adep = srsRouteItem.FromPoint,
        Dest = srsRouteItem.ToPoint,
        MinFL = srsRouteItem.FromFL,
        MaxFL = srsRouteItem.ToFL,
        Route = srsRouteItem.SRSRoute
      };
      return ret;
    }

    public IEnumerable<string> RouteFoundationErrors
    {
      // Returns a new, empty list on each call, so this adapter never reports errors.
      get { return new List<string>() {};}}

    #endregion

  }
}
