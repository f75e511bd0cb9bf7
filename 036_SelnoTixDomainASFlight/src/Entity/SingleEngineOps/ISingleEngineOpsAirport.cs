/*
 * Describes an airport for single-engine operations: its position, range and safety margin, plus a
 * settable SqlGeography range shape and the flight level that shape was based on.
 */
using System;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.Utility.ASGeometry.Coordinates;
using Microsoft.SqlServer.Types;

namespace SelnoTix.Domain.ASFlight.Entity.SingleEngineOps
{
    public interface ISingleEngineOpsAirport
    {
        IAirport Airport { get; }
        double Latitude { get; }
        double Longitude { get; }
        ASLength Range { get; }
        ISphericalCoordinate ReferencePosition { get; }
        SqlGeography SingleEngineRangeShape { get; set; }
        ASLength BasedOnFlightlevel { get; set; }
        ASLength SafetyMargin { get; }
    }
}
