/*
 * Copies route points into resolved route points and into AtcRoutePoint objects, and translates
 * the point type, source, connection and SID/STAR strategy enums between the two sides.
 * ConvertATCRoute walks the input list and builds each point through GetResolvedAtcRoutePoint.
 * That method copies the fields and, when the type maps to Unknown, asks the nav lookup service
 * for the identifier and takes the type of the nearest match. Every method is static and no state
 * is shared, so the methods can be called in any order.
 */
namespace SelnoTix.Business.Logic.Aviation.Route.Converter
{
  using System;
  using System.Collections.Generic;  
  using System.Linq;

  using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
  using SelnoTix.Business.Logic.Aviation.Route.RouteEntities;
  using SelnoTix.Utility.ASGeometry.Coordinates;
  using SelnoTix.Utility.AtcRouteResolver;
  using SelnoTix.Utility.AtcRouteResolver.Contract;
  using SelnoTix.Domain.ASInterfaces.NavLookup;

  public class ATCRouteConverter
  {
    /// <summary>
    /// A null list returns null, not an empty route. Null elements are skipped, so the result can
    /// hold fewer points than the input. A null lookup service is accepted; points then keep the
    /// enum-mapped type, which may be Unknown.
    /// </summary>
    public static ResolvedATCRoute ConvertATCRoute(IReadOnlyList<RoutePoint> atcRoute, INavLookupService lookupService)
    {
      if (atcRoute == null)
      {
        return null;
      }

      var resolvedATCRoute = new ResolvedATCRoute();
      foreach (var atcRoutePoint in atcRoute)
      {
        var resolvedAtcRoutePoint = GetResolvedAtcRoutePoint(atcRoutePoint, lookupService);
        if (resolvedAtcRoutePoint != null)
        {
          resolvedATCRoute.Add(resolvedAtcRoutePoint);
        }

      }

      return resolvedATCRoute;
    }

    /// <summary>
    /// Unlike ConvertATCRoute, this adds each element with no null check, so a null in the sequence
    /// is passed to Add as it is.
    /// </summary>
    public static ResolvedATCRoute CreateResolvedATCRoute(IEnumerable<ResolvedATCRoutePoint> atcRoutePoints)
    {
      if (atcRoutePoints == null)
      {
        return null;
      }
      var resolvedATCRoute = new ResolvedATCRoute();
      foreach (var atcRoutePoint in atcRoutePoints)
      {
        resolvedATCRoute.Add(atcRoutePoint);
      }

      return resolvedATCRoute;

    }

    /// <summary>
    /// Type and VHFNavaidType are both derived from the same source PointType, and ConnectionType
    /// is derived from the raw Connection text, which is also kept in ConnectionFromPrevious.
    /// </summary>
    private static ResolvedATCRoutePoint GetResolvedAtcRoutePoint(RoutePoint atcRoutePoint, INavLookupService navLookupService)
    {
      if (atcRoutePoint == null)
      {
        return null;
      }

      var resolvedAtcRoutePoint = new ResolvedATCRoutePoint
      {
        ATCSource = atcRoutePoint.ATCSource,
        CruiseTable = atcRoutePoint.CruiseTable,
        FIR = atcRoutePoint.FIR,
        Identifier = atcRoutePoint.Identifier,
        Lat = atcRoutePoint.Latitude,
        Lon = atcRoutePoint.Longitude,
        LowerLevel = atcRoutePoint.LowerLimit,
        UpperLevel = atcRoutePoint.UpperLimit,
        MagneticVariation = atcRoutePoint.MagneticVariation,
        Name = atcRoutePoint.Name,
        Source = GetNavPointSource(atcRoutePoint.Source),
        Type = GetNavPointType(atcRoutePoint.Type),
        ConnectionFromPrevious = atcRoutePoint.Connection,
        ConnectionType = GetConnectionType(atcRoutePoint),
        FL = atcRoutePoint.Altitude,
        Distance_previous = atcRoutePoint.DistanceFromPreviousPoint,
        Distance_accumulated = atcRoutePoint.AccumulatedDistance,
        VHFNavaidType = GetVHFNavaidType(atcRoutePoint.Type),
        IcaoAreaCode = atcRoutePoint.IcaoAreaCode,
        IsBorderCrossing = atcRoutePoint.IsBorderCrossing,
        FlightRules = atcRoutePoint.FlightRule,
        StayInfo = atcRoutePoint.StayInfo
      };

      // The lookup has to run after the initializer, because it reads Identifier, Lat and Lon from
      // the new point. It can change only Type; VHFNavaidType stays as mapped from the original
      // PointType, so a point found this way keeps None.
      if (resolvedAtcRoutePoint.Type == NavPointType.Unknown)
      {
        UpdateTypeUsingNavLookupService(resolvedAtcRoutePoint, navLookupService);
      }

      return resolvedAtcRoutePoint;
    }

    /// <summary>
    /// A null point, an empty or null Connection, or the exact text "DCT" gives DCT. Any other text
    /// gives Airway, and the comparison is case-sensitive, so "dct" becomes Airway.
    /// </summary>
    private static ResolvedRouteConnectionType GetConnectionType(RoutePoint atcRoutePoint)
    {
      if (atcRoutePoint == null)
      {
        return ResolvedRouteConnectionType.DCT;
      }
      if (string.IsNullOrEmpty(atcRoutePoint.Connection) || atcRoutePoint.Connection == "DCT")
      {
        return ResolvedRouteConnectionType.DCT;
      }

      return ResolvedRouteConnectionType.Airway;
    }

    /// <summary>
    /// The type stays unchanged when either argument is null or the lookup finds nothing. With a
    /// single match, that match's type is used directly. With several matches, the candidate
    /// nearest to the point's own Lat/Lon wins; for example, of two entries sharing an identifier,
    /// the one geographically closer to the route point decides the type.
    /// </summary>
    public static void UpdateTypeUsingNavLookupService(ResolvedATCRoutePoint resolvedATCRoutePoint, INavLookupService navLookupService)
    {
      if (resolvedATCRoutePoint == null || navLookupService == null)
      {
        return;
      }

      var navPoints = navLookupService.GetNavPoint(resolvedATCRoutePoint.Identifier);
      if (!navPoints.Any())
      {
        return;
      }

      if (navPoints.Count() == 1)
      {
        resolvedATCRoutePoint.Type = GetNavPointType(navPoints.First());
        return;
      }

      var atcPointPosition = new ASSphereCoord2D(resolvedATCRoutePoint.Lat, resolvedATCRoutePoint.Lon);
      // OrderBy is a stable sort, so when two candidates are equally distant, the one the lookup
      // returned first is chosen.
      var closestPointInNavLookup = navPoints.OrderBy(n => CalculateDistance(n, atcPointPosition)).First();
      resolvedATCRoutePoint.Type = GetNavPointType(closestPointInNavLookup);
    }

    /// <summary>
    /// The result is only used as a sort key, so its unit does not affect which candidate is
    /// chosen.
    /// </summary>
    private static double CalculateDistance(RoutePoint atcRoutePoint, ASSphereCoord2D position)
    {
      var atcPointPosition = new ASSphereCoord2D((double)atcRoutePoint.Latitude, (double)atcRoutePoint.Longitude);
      return atcPointPosition.CalcDistanceTo(position, false);
    }

    /// <summary>
    /// This gives the same mapping as the PointType overload, applied to a point's Type. VOR, DME
    /// and VORDME all map to Fix, while NDB maps to Navaid.
    /// </summary>
    internal static NavPointType GetNavPointType(RoutePoint atcRoutePoint)
    {
      switch (atcRoutePoint.Type)
      {
        case PointType.NDB:
          return NavPointType.Navaid;
        case PointType.VOR:
          return NavPointType.Fix;
        case PointType.DME:
          return NavPointType.Fix;
        case PointType.VORDME:
          return NavPointType.Fix;
        case PointType.Waypoint:
          return NavPointType.Waypoint;
        case PointType.Airport:
          return NavPointType.Airport;
        case PointType.RADAR_POSITION:
          return NavPointType.RadarPosition;
        default:
          return NavPointType.Unknown;
      }
    }

    /// <summary>
    /// Any type outside the seven listed cases yields Unknown. GetResolvedAtcRoutePoint then falls
    /// back to the lookup, while ConvertATCRoutePoint keeps Unknown.
    /// </summary>
    internal static NavPointType GetNavPointType(PointType type)
    {
      switch (type)
      {
        case PointType.NDB:
          return NavPointType.Navaid;
        case PointType.VOR:
          return NavPointType.Fix;
        case PointType.DME:
          return NavPointType.Fix;
        case PointType.VORDME:
          return NavPointType.Fix;
        case PointType.Waypoint:
          return NavPointType.Waypoint;
        case PointType.Airport:
          return NavPointType.Airport;
        case PointType.RADAR_POSITION:
          return NavPointType.RadarPosition;
        default:
          return NavPointType.Unknown;
      }
    }

    /// <summary>
    /// An unmapped source becomes Unknown instead of throwing an exception.
    /// </summary>
    private static NavPointSource GetNavPointSource(PointSource source)
    {
      switch (source)
      {
        case PointSource.ARINC_424:
          return NavPointSource.Arinc424;
        case PointSource.EUR_DABS:
          return NavPointSource.EurDABS;
        case PointSource.ICAO:
          return NavPointSource.Icao;
        case PointSource.NAV_CANADA:
          return NavPointSource.NavCanada;
        case PointSource.SYSTEM_ACCOUNT:
          return NavPointSource.SystemAccount;
        case PointSource.ADMIN:
          return NavPointSource.Admin;
        case PointSource.AIXM_2_0:
          return NavPointSource.Aixm20;
        case PointSource.AIXM_4_5:
          return NavPointSource.Aixm45;
        case PointSource.AIXM_5_1:
          return NavPointSource.Aixm51;
        default:
          return NavPointSource.Unknown;
      }
    }

    /// <summary>
    /// Only the three VHF types carry a navaid kind, and NDB and every other type give None. As a
    /// result, a VOR point ends up with Type Fix and VHFNavaidType VOR.
    /// </summary>
    private static VHFNavaidType GetVHFNavaidType(PointType type)
    {
      if (type == PointType.VOR)
      {
        return VHFNavaidType.VOR;
      }
      if (type == PointType.DME)
      {
        return VHFNavaidType.DME;
      }
      if (type == PointType.VORDME)
      {
        return VHFNavaidType.VORDME;
      }

      return VHFNavaidType.None;
    }

    /// <summary>
    /// Runway and procedure identifiers are copied one to one, and both strategies go through
    /// GetSidStarStrategyType; a null input gives null.
    /// </summary>
    public static SelnoTix.Utility.AtcRouteResolver.Contract.SidStarInfo GetSidStarInfo(Business.Logic.Aviation.Route.RouteEntities.SidStarInfo sidStarInfo)
    {
      if (sidStarInfo == null)
      {
        return null;
      }

      return new SelnoTix.Utility.AtcRouteResolver.Contract.SidStarInfo
      {
        DepRW = sidStarInfo.DepartureRunwayIdentifier,
        DestRW = sidStarInfo.DestinationRunwayIdentifier,
        SID = sidStarInfo.SIDIdentifier,
        STAR = sidStarInfo.STARIdentifier,
        SidStrategey = GetSidStarStrategyType(sidStarInfo.SidStrategy),
        StarStrategy = GetSidStarStrategyType(sidStarInfo.StarStrategy)
      };
    }

    /// <summary>
    /// Longest, Shortest and None map by name, and every other value becomes Homebrew.
    /// </summary>
    internal static SelnoTix.Utility.AtcRouteResolver.Contract.SidStarStrategyType GetSidStarStrategyType(SelnoTix.Business.Logic.Aviation.Route.RouteEntities.SidStarStrategyType type)
    {
      switch (type)
      {
        case RouteEntities.SidStarStrategyType.Longest:
          return SelnoTix.Utility.AtcRouteResolver.Contract.SidStarStrategyType.Longest;
        case RouteEntities.SidStarStrategyType.Shortest:
          return SelnoTix.Utility.AtcRouteResolver.Contract.SidStarStrategyType.Shortest;
        case RouteEntities.SidStarStrategyType.None:
          return SelnoTix.Utility.AtcRouteResolver.Contract.SidStarStrategyType.None;
        default:
          return SelnoTix.Utility.AtcRouteResolver.Contract.SidStarStrategyType.Homebrew;
      }
    }

    /// <summary>
    /// No lookup fallback is used here, so an unmapped type stays Unknown. Compared with
    /// GetResolvedAtcRoutePoint, this copies Speed and the raw Connection text, but not the levels,
    /// ConnectionType, flight rules, border crossing, area code or stay info.
    /// </summary>
    public static AtcRoutePoint ConvertATCRoutePoint(RoutePoint atcRoutePoint)
    {
      if (atcRoutePoint == null)
      {
        return null;
      }

      var navRoutePoint = new AtcRoutePoint
      {
        Identifier = atcRoutePoint.Identifier,
        CruiseTable = atcRoutePoint.CruiseTable,
        FIR = atcRoutePoint.FIR,
        Lat = atcRoutePoint.Latitude,
        Lon = atcRoutePoint.Longitude,
        MagneticVariation = atcRoutePoint.MagneticVariation,
        Name = atcRoutePoint.Name,
        Type = GetNavPointType(atcRoutePoint.Type),
        ATCSource = atcRoutePoint.ATCSource,
        Connection = atcRoutePoint.Connection,
        Distance_previous = atcRoutePoint.DistanceFromPreviousPoint,
        Distance_accumulated = atcRoutePoint.AccumulatedDistance,
        FL = atcRoutePoint.Altitude,
        Speed = atcRoutePoint.Speed,
        Source = GetNavPointSource(atcRoutePoint.Source),
      };

      return navRoutePoint;

    }

  }
}
