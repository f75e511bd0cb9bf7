/*
 * Describes one phase of a single engine flight: its type, entry and exit positions, entry and
 * exit times and flight level. Positions are stored as new ASSphereCoord2D objects built from
 * latitude and longitude only, and TotalTime derives the phase length from the two times.
 */
using System;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASUnits.Length;

namespace SelnoTix.Domain.ASFlight.Entity.SingleEngineOps
{
  public class SingleEngineOpsSequence : ISingleEngineOpsSequence
  {
    private ISphericalCoordinate m_ExitPosition;
    public SingleEngineOpsSequenceType SequenceType { get; set; }
    public ISphericalCoordinate EntryPosition { get; }

    public ISphericalCoordinate ExitPosition
    {
      get => m_ExitPosition;
      set
      {
        if (value == null)
        {
          m_ExitPosition = null;
          return;
        }

        // Only latitude and longitude are carried into the stored coordinate.
        m_ExitPosition = new ASSphereCoord2D(value.Latitude, value.Longitude);
      }
    }

    public DateTime EntryTime { get; set; }
    public DateTime ExitTime { get; set; }

    public TimeSpan TotalTime
    {
      get
      {
        // Rounded to whole seconds with Math.Round's default banker's rounding: 89.6 s gives 90 s
        // and 0.5 s gives 0 s; an exit not after entry gives zero.
        if (ExitTime > EntryTime)
          return TimeSpan.FromSeconds(Math.Round(ExitTime.Subtract(EntryTime).TotalSeconds, 0));
        return TimeSpan.Zero;
      }
    }

    public ASLength Flightlevel { get; set; }

    public SingleEngineOpsSequence(SingleEngineOpsSequenceType sequenceType,
      ISphericalCoordinate entryPosition, DateTime entryTime, DateTime exitTime)
    {
      SequenceType = sequenceType;
      // The entry position must be non-null, since its coordinates are read directly.
      EntryPosition = new ASSphereCoord2D(entryPosition.Latitude, entryPosition.Longitude);
      EntryTime = entryTime;
      ExitTime = exitTime;
    }
  }
}
