/*
 * Lists the roles a waypoint may carry. They run from departure and arrival airports through climb
 * and descent markers, airspace boundaries and navaids to ETOPS positions and decision points.
 */
namespace SelnoTix.Domain.BelvaTo
{
    public enum EWaypointFunctionType
    {
        /// <summary>
        /// This is the zero member, so an unset field of this enum reads as DepartureAirport.
        /// </summary>
        DepartureAirport,
        ArrivalAirport,
        TopOfClimb,
        TopOfDescent,
        BottomOfClimb,
        BottomOfDescend,
        AirspaceBoundary,
        OceanicAirspaceBoundary,
        PointOfSafeReturn,
        PointOfNoReturn,
        Compulsory,
        ReportingPoint,
        GridPoint,
        FreeFlightEnroutePoint,
        NDB_NavAid,
        VOR_NavAid,
        EtopsEntryPosition,
        EtopsExitPosition,
        PointOfEqualTime,
        PointOfEqualFuel,
        RedispatchDecisionPoint,
        ATCFlightplanRelevant,
        TerrainClearenceDecisionPoint
    }
}
