/*
 * Names the fields of a calculated flight log entry, from index, state, and accumulated time and
 * fuel, through waypoint, airway, weather, speed, heading and track data, to the minimum required
 * fuel. The 41 members take implicit values 0 to 40 in declaration order, so FlightLevel is 14 and
 * MinReqFuelIncludingContingeny is 40. Inserting or reordering a member shifts every later value.
 */
using System.Diagnostics.CodeAnalysis;

namespace SelnoTix.Domain.ASFlight.Entity.FlightCalculation
{
    public enum PPSCalcFlightLogColumns
    { 
    Index,
        StateId, 
        AccumulatedTime, 
        AccumulatedFuel,
        WaypointId, 
        WaypointLatitude, 
        WaypointLongitude, 
        WaypointVariation,
        WaypointFrequency,   
        WaypointType, 
        WaypointName, 
        FIR,
        CalculatedFromFIR,
        CalculatedToFIR,
        FlightLevel,
        AirwayId, 
        AirwayCruiseTable, 
        AirwayMinFL, 
        AirwayMaxFL, 
        AirwayCourse, 
        AirwayCompulsaryPoint,   
        CalculatedCourse,   
        AccumulatedDistance,
        Procedure,           
        ISA, 
        Temperature,
        MSA, 
        WindDirection, 
        WindVelocity, 
        ClearAirTurbulance,
        WindCorrection, 
        TrueAirSpeed, 
        GroundSpeed, 
        AccumulatedCALVELIADistance,   
        MagneticHeading, 
        TrueHeading, 
        MagneticTrack, 
        TrueTrack,   
        FuelFlow,   
        MinReqFuel,
        MinReqFuelIncludingContingeny
    }
}
