/*
 * Describes an airport usable under single engine operations, with its range, the flight level
 * that range is based on, a safety margin and a cached range shape. Setting Range clears the shape
 * so that a shape built for an earlier range is never kept; the shape is assigned from outside.
 */
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASUnits.Length;
using Microsoft.SqlServer.Types;

namespace SelnoTix.Domain.ASFlight.Entity.SingleEngineOps
{
  public class SingleEngineOpsAirport : ISingleEngineOpsAirport
  {
    private ASLength m_Range;

    public IAirport Airport { get; }

    public ASLength Range
    {
      get => m_Range;
      set
      {
        m_Range = value;
        // Clearing here means whoever fills SingleEngineRangeShape must rebuild it after each
        // range change.
        SingleEngineRangeShape = null;
      }
    }

    public ASLength BasedOnFlightlevel { get; set; }

    public ASLength SafetyMargin { get; }

    public ISphericalCoordinate ReferencePosition => Airport?.Position;

    /// <summary>
    /// Without a position both coordinates read as 0, which looks the same as a real position at 0
    /// degrees.
    /// </summary>
    public double Latitude => Airport?.Position != null ? Airport.Position.Latitude : 0;
    public double Longitude => Airport?.Position != null ? Airport.Position.Longitude : 0;

    public SqlGeography SingleEngineRangeShape { get; set; }

    public SingleEngineOpsAirport(IAirport airport, ASLength range, ASLength basedOnFlightlevel, ASLength safetyMargin)
    {
      Airport = airport;
      // Going through the setter means the shape always starts null after construction.
      Range = range;
      BasedOnFlightlevel = basedOnFlightlevel;
      SafetyMargin = safetyMargin;
    }
  }
}
