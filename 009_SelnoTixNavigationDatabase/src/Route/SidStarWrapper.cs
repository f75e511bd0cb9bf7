/*
 * Wraps one procedure record with a chosen runway and enroute point, and derives from them the
 * specific path, distances along that path, and checks on its parts and transitions. Path is
 * fetched anew from the procedure on each access via GetSpecificPath, so every distance method
 * walks the point list current for this runway and enroute point. Leg lengths come from
 * CalcDistanceTo between consecutive points and are wrapped as nautical miles, with the optional
 * AdditionalDistance added only by Distance and DistanceToApproachFix. Equality compares the
 * procedure, runway and enroute point identifiers.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASUnits.Length;

namespace SelnoTix.NavigationDatabase.Route
{
  public class SidStarWrapper : ISidStarWrapper, IEquatable<ISidStarWrapper>
  {
    /// <summary>
    /// Copied from sidStar.Id at construction, so it stays fixed even though SidStar has a private
    /// setter.
    /// </summary>
    private readonly int m_DBIdent;
    private readonly IRunway m_Runway;
    private readonly IPoint m_EnroutePoint;
    private ESIDSTAR m_SidStar;

    public SidStarWrapper(ESIDSTAR sidStar, IRunway runway, IPoint point)
    {
      m_SidStar = sidStar;
      m_DBIdent = sidStar.Id;
      m_Runway = runway;
      m_EnroutePoint = point;
    }

    public Guid Guid { get; set; }

    public virtual ASLength Distance
    {
      // Full procedure length for this runway and enroute point plus any AdditionalDistance.
      get { return m_SidStar.Distance(m_Runway, m_EnroutePoint, false) + GetAdditionalDistance(); }
    }

    public ASLength DistanceToApproachFix()
    {
      // Without an argument the fix is the last point of the path.
      var approachPoint = Path.LastPoint();
      return DistanceToApproachFix(approachPoint);
    }

    public ASLength DistanceToApproachFix(IPoint approachPoint)
    {
      // Only STAR-side procedures are accepted; SIDs throw before any distance is computed.
      if (SimpleType == ESIDSTAR.SIDOrSTAR.SID)
      {
        throw new Exception("This method should only be used for STAR types");
      }

      try
      {
        if (approachPoint == null ||
          Path == null ||
          Path.Points == null ||
          !Path.Points.Any())
        {
          return Distance;
        }


        double totalDistanceToRunway = 0;
        // A fix equal to the first point gives zero, without AdditionalDistance.
        if (Path.Points.First().Identifier == approachPoint.Identifier)
        {
          return ASLength.Zero;
        }

        // Despite its name, the flag turns on once the fix is reached, so only legs before the fix
        // are summed. Example: points A,B,C,D with fix C sums A-B and B-C, then skips C-D. If the
        // fix is absent, every leg is summed.
        var isSearchingFirstPart = false;

        // The loop stops one short of Path.Count() so that index + 1 addresses the second point of
        // each leg.
        for (int index = 0; index < Path.Count() - 1; index++)
        {
          if (Path.Points[index].Identifier == approachPoint.Identifier)
          {
            isSearchingFirstPart = true;
          }

          if (isSearchingFirstPart)
          {
            continue;
          }

          totalDistanceToRunway +=
            Path.Points[index].Position.CalcDistanceTo(Path.Points[index + 1].Position, false);
        }

        return ASLength.Create(new NauticalMile(), totalDistanceToRunway) + GetAdditionalDistance();
      }
      catch (Exception ex)
      {
        // The exception is written to the console and rethrown with its original stack.
        Console.WriteLine(ex);
        throw;
      }
    }

    public ASLength GetIntermediateDistance(IPoint intermediatePoint)
    {
      try
      {
        // SIDs measure from the runway up to the point, and all other types measure from the point
        // to the end.
        return SimpleType == ESIDSTAR.SIDOrSTAR.SID ?
          GetIntermediateSIDDistance(intermediatePoint) :
          GetIntermediateSTARDistance(intermediatePoint);
      }
      catch (Exception ex)
      {
        Console.WriteLine(ex);
        throw;
      }
    }

    public ASLength GetIntermediateSIDDistance(IPoint intermediatePoint)
    {
      try
      {
        if (intermediatePoint == null)
        {
          // A null point falls back to the full Distance, including AdditionalDistance.
          return Distance;
        }

        double totalDistanceWithoutRunway = 0;
        // Legs are summed from the first path point until the intermediate point. With points
        // A,B,C and point B, only A-B counts. An absent point sums all legs.
        for (int index = 0; index < Path.Count() - 1; index++)
        {
          if (Path.Points[index].Identifier == intermediatePoint.Identifier)
          {
            break;
          }

          totalDistanceWithoutRunway +=
            Path.Points[index].Position.CalcDistanceTo(Path.Points[index + 1].Position, false);
        }

        // The runway-to-first-point leg is always added, so Runway and a non-empty Path.Points are
        // required here; no AdditionalDistance is included.
        totalDistanceWithoutRunway +=
          Runway.Position.CalcDistanceTo(Path.Points.First().Position, false);

        return ASLength.Create(new NauticalMile(), totalDistanceWithoutRunway);
      }
      catch (Exception ex)
      {
        Console.WriteLine(ex);
        throw;
      }
    }

    public ASLength GetIntermediateSTARDistance(IPoint intermediatePoint)
    {
      try
      {
        if (intermediatePoint == null ||
          Path == null ||
          Path.Points == null ||
          !Path.Points.Any())
        {
          return Distance;
        }

        double totalDistanceFromIntermediatePointToDestination = 0;
        // The flag turns on at the intermediate point and stays on, so legs from it to the end are
        // summed. With A,B,C,D and point B, the sum is B-C plus C-D. An absent point gives zero.
        var isSearchingFirstPart = Path.Points.First().Identifier == intermediatePoint.Identifier;

        for (int index = 0; index < Path.Count() - 1; index++)
        {
          if (Path.Points[index].Identifier == intermediatePoint.Identifier)
          {
            isSearchingFirstPart = true;
          }

          if (!isSearchingFirstPart)
          {
            continue;
          }

          totalDistanceFromIntermediatePointToDestination +=
            Path.Points[index].Position.CalcDistanceTo(Path.Points[index + 1].Position, false);
        }

        return ASLength.Create(new NauticalMile(), totalDistanceFromIntermediatePointToDestination);
      }
      catch (Exception ex)
      {
        Console.WriteLine(ex);
        throw;
      }
    }

    public bool IsStarConnectedToApproach(ISidStarWrapper approach)
    {
      if (approach == null)
      {
        return false;
      }

      // The wrapper itself must be a STAR, and the argument must be STAR-side with Type Approach;
      // otherwise these checks throw.
      if (SidStar.SimpleType != ESIDSTAR.SIDOrSTAR.STAR)
      {
        throw new Exception("This method can only be used on STAR types");
      }
      if (approach.SimpleType != ESIDSTAR.SIDOrSTAR.STAR ||
        approach.Type != ESIDSTAR.SIDSTARType.Approach)
      {
        throw new Exception("Only approach types can be connected to STAR types");
      }

      var lastPointOfStar = Path.LastPoint();
      if (lastPointOfStar == null || approach.Path.FirstPoint() == null)
      {
        return false;
      }

      // Connected means the STAR's last point and the approach's first point share an identifier.
      return lastPointOfStar.Identifier == approach.Path.FirstPoint().Identifier;
    }

    public ASLength CalculateNonConnectedStarApproachDistance(ISidStarWrapper approach)
    {
      if (approach == null)
      {
        return Distance;
      }

      var lastPointOfStar = Path.LastPoint();
      if (lastPointOfStar == null || approach.Path.FirstPoint() == null)
      {
        return Distance;
      }

      // Passing the STAR's own last point means the fix is never reached inside the loop, so every
      // STAR leg plus AdditionalDistance is counted, or zero if the path starts at that point. The
      // result is then the STAR, the gap leg to the approach's first point when both positions
      // exist, and the full approach Distance.
      var totalDistanceToLift = DistanceToApproachFix(lastPointOfStar);

      if (lastPointOfStar.Position != null && approach.Path.FirstPoint() != null && approach.Path.FirstPoint().Position != null)
      {
        totalDistanceToLift += ASLength.Create(new NauticalMile(), lastPointOfStar.Position.CalcDistanceTo(approach.Path.FirstPoint().Position, false));
      }

      totalDistanceToLift += approach.Distance;

      return totalDistanceToLift;
    }

    private ASLength GetAdditionalDistance()
    {
      return !AdditionalDistance.HasValue ? ASLength.Zero : ASLength.Create(new NauticalMile(), AdditionalDistance.Value);
    }

    public bool HasPartsStartingAt(string pointIdentifier)
    {
      // Each sub-path is checked, empty ones are skipped, and the first match by exact identifier
      // returns true.
      if (Path == null || Path.Paths == null || !Path.Paths.Any())
      {
        return false;
      }

      foreach (var path in Path.Paths)
      {
        if (path.Points == null || !path.Points.Any())
        {
          continue;
        }

        if (path.Points.First().Identifier == pointIdentifier)
        {
          return true;
        }
      }

      return false;
    }

    public bool HasPartsEndingAt(string pointIdentifier)
    {
      if (Path == null || Path.Paths == null || !Path.Paths.Any())
      {
        return false;
      }

      foreach (var path in Path.Paths)
      {
        if (path.Points == null || !path.Points.Any())
        {
          continue;
        }

        if (path.Points.Last().Identifier == pointIdentifier)
        {
          return true;
        }
      }

      return false;
    }

    public bool IsFirstPartApproachTransition()
    {
      // Only the first part is examined; later approach-transition parts do not count.
      if (Path == null ||
        !Path.Paths.Any() ||
        Path.Paths.First() == null)
      {
        return false;
      }

      return Path.Paths.First().Part.Transition == ESIDSTARPart.TransitionType.ApproachTransition;
    }

    public IEnumerable<ESIDSTARMultiPartPath> GetCompletePathsFromPartsStartingAt(string pointIdentifier)
    {
      var paths = new List<ESIDSTARMultiPartPath>();

      if (Path == null || !Path.Paths.Any())
      {
        return paths;
      }

      // The list holds at most one path, built from the part starting at the given point.
      paths.Add(Path.GetPathStartingAt(pointIdentifier, true));

      return paths;
    }

    public IEnumerable<ESIDSTARMultiPartPath> GetCompletePathsWithoutEnrouteTransitions(string runwayIdentifier)
    {
      var paths = new List<ESIDSTARMultiPartPath>();

      // Non-approach types return null rather than an empty list, so callers must handle both.
      if (Type != ESIDSTAR.SIDSTARType.Approach)
      {
        return null;
      }

      if (Path != null)
      {
        // A path is produced only if some part is an approach transition; it keeps every other
        // part in order. Otherwise the list is empty.
        if (Path.Paths.Any(p => p.Part.Transition == ESIDSTARPart.TransitionType.ApproachTransition))
        {
          var path = new ESIDSTARMultiPartPath
          {
            Paths = Path.Paths.Where(p => p.Part.Transition != ESIDSTARPart.TransitionType.ApproachTransition).ToList()
          };
          paths.Add(path);
        }
      }

      return paths;
    }

    private ESIDSTARMultiPartPath GetPathWithoutEnrouteTransition(ESIDSTARMultiPartPath path)
    {
      var pathToReturn = new ESIDSTARMultiPartPath();

      if (path == null)
      {
        return null;
      }

      // A path with nothing to strip is returned as the same instance, and otherwise a new path is
      // built.
      if (!path.Paths.Any(p => p.Part.Transition == ESIDSTARPart.TransitionType.ApproachTransition))
      {
        return path;
      }

      pathToReturn.Paths = path.Paths.Where(p => p.Part.Transition != ESIDSTARPart.TransitionType.ApproachTransition).ToList();

      return pathToReturn;
    }

    public int DBIdent
    {
      get { return m_DBIdent; }
    }

    public string Identifier
    {
      get { return m_SidStar?.Identifier; }
    }

    public string Arinc424Identifier
    {
      get { return m_SidStar?.Arinc424Identifier; }
    }

    public string RunwayIdentifier
    {
      get { return m_Runway?.Identifier; }
    }

    public string EnroutePointIdentifier
    {
      get { return m_EnroutePoint?.Identifier; }
    }

    public string AirportIdentifier
    {
      get { return m_SidStar.Airport?.Identifier; }
    }

    public IAirport Airport
    {
      get { return m_SidStar?.Airport; }
    }

    internal ESIDSTAR SidStar
    {
      get { return m_SidStar; }
      private set { m_SidStar = value; }
    }

    public IRunway Runway
    {
      get { return m_Runway; }
    }

    public IPoint EnroutePoint
    {
      get { return m_EnroutePoint; }
    }

    public ByATCType ATCOnly
    {
      get{
        // A single part marked NoReservation makes the whole procedure NoReservation. An empty
        // part list yields ByATC.
        if (!Path.Paths.Any(p => p.Part.ByATCOnly == ByATCType.NoReservation))
        {
          return ByATCType.ByATC;
        }

        return ByATCType.NoReservation;
      }
    }

    public virtual ESIDSTARMultiPartPath Path
    {
      // Recomputed on every access, so repeated use inside one method fetches the path several
      // times.
      get { return m_SidStar.GetSpecificPath(m_Runway, m_EnroutePoint); }
    }

    public ESIDSTAR.SIDOrSTAR SimpleType
    {
      get { return m_SidStar.SimpleType; }
    }

    public ESIDSTAR.SIDSTARType Type
    {
      get { return m_SidStar.Type; }
    }

    public ApproachCategory ApproachCategory
    {
      get
      {
        if (string.IsNullOrEmpty(Identifier))
        {
          return ApproachCategory.Other;
        }

        // Only a leading "I", in either case, yields Instrument. Every other first letter, listed
        // or not, maps to Other.
        switch (Identifier.Substring(0, 1).ToUpperInvariant())
        {   
          case "I" :
            {
              return ApproachCategory.Instrument;
            }
          case "B" :
          case "D" :
          case "G" :
          case "H" :
          case "L" :
          case "N" :
          case "P" :
          case "Q" :
          case "R" :
          case "S" :
          case "T" :
          case "U" :
          case "V" :
          case "X" :
            {
              return ApproachCategory.Other;
            }
          default :
            {
              return ApproachCategory.Other;
            }
        }
      }
    }

    /// <summary>
    /// Extra nautical miles added by Distance and DistanceToApproachFix but not by the
    /// intermediate-distance methods.
    /// </summary>
    public double? AdditionalDistance { get; set; }

    public bool IsLastPartManualTermination { get; set; }

    public bool Equals(ISidStarWrapper other)
    {
      if (other == null)
      {
        return false;
      }
      // Two wrappers match when all three identifiers match, even if they wrap different procedure
      // objects. Null identifiers compare equal to each other.
      if (// Compare the values
        Identifier == other.Identifier &&
        RunwayIdentifier == other.RunwayIdentifier &&
        EnroutePointIdentifier == other.EnroutePointIdentifier)
      {
        return true;
      }
      return false;
    }
  }
}
