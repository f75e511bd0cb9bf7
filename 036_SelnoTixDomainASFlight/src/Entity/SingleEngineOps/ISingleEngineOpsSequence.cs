/*
 * Models one stretch of a flight for single-engine operations, bounded by entry and exit positions
 * and times, with a read-only total time and a sequence type.
 */
using System;
using SelnoTix.Utility.ASGeometry.Coordinates;

namespace SelnoTix.Domain.ASFlight.Entity.SingleEngineOps
{
    public interface ISingleEngineOpsSequence
    {
        ISphericalCoordinate EntryPosition { get; }
        DateTime EntryTime { get; set; }
        ISphericalCoordinate ExitPosition { get; set; }
        DateTime ExitTime { get; set; }
        SingleEngineOpsSequenceType SequenceType { get; set; }
        TimeSpan TotalTime { get; }
    }
    public enum SingleEngineOpsSequenceType : int
    {
        /// <summary>
        /// None is zero, so a default-initialized sequence type reads as unclassified.
        /// </summary>
        None = 0,

        Climb = 1,
        InsideGlideRange = 2,
        OutsideGlideRange = 3,
        Descend = 4,
    }
}
