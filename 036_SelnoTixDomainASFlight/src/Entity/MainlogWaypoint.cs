/*
 * Holds one waypoint row as text, one property per field, with Index giving its place in the
 * collection. Only two members compute anything. Position parses the latitude and longitude text
 * into a spherical point. WaypointName cuts a display name out of WaypointInfo and falls back to
 * WaypointId.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.PPSEXE;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASGeometry.Primitives;
using SelnoTix.Utility.TalnoRex;

namespace SelnoTix.Domain.ASFlight.Entity
{
    public class MainlogWaypoint : IMainlogWaypoint
    {
        /// <summary>
        /// Ordinal number (index) of a waypoint in the MainLogWaypointCollection
        /// </summary>
        public int Index { get; set; }

        public string WaypointId { get; set; }

        public string FlightLevel { get; set; }

        public string WindDirection { get; set; }

        public string WindVelocity { get; set; }

        public string WindCorrection { get; set; }

        public string SegmentMinutes { get; set; }

        public string Field7 { get; set; }

        public string Field8 { get; set; }

        public string Distance { get; set; }

        public string Field10 { get; set; }

        public string WaypointInfo { get; set; }

        public string Latitude { get; set; }

        public string Longitude { get; set; }

        public string Variation { get; set; }

        public ASPoint Position
        {
            get
            {
                // A new point is built on every read, and each coordinate goes through
                // PPSNumbers.ParsePPSDouble with 0 as its default. Editing Latitude or Longitude
                // therefore changes the next Position.
                return new ASPoint(new ASSphereCoord2D(SelnoTix.Utility.TalnoRex.PPSNumbers.ParsePPSDouble(Latitude, 0d), SelnoTix.Utility.TalnoRex.PPSNumbers.ParsePPSDouble(Longitude, 0d)));
            }
        }

        public string AccumulatedDistance { get; set; }

        public string Minutes { get; set; }

        public string Field17 { get; set; }

        public string TrueAirspeed { get; set; }

        public string GroundSpeed { get; set; }

        public string FuelFlowPerHour { get; set; }

        public string Field21 { get; set; }

        public string Field22 { get; set; }

        public string Temperature { get; set; }

        public string RemainingFuel { get; set; }

        public string Field25 { get; set; }

        public string Field26 { get; set; }

        public string GridMora { get; set; }

        public string WaypointName
        {
            get
            {
                if(string.IsNullOrEmpty(WaypointInfo))
                {
                    return WaypointId;
                }

                int endindex = WaypointInfo.IndexOf(" ", System.StringComparison.Ordinal);
                // A leading space (index 0) or no space at all leaves no usable first word, so
                // WaypointId is used instead.
                if (endindex <= 0)
                {
                    return WaypointId;
                }

                // An FIR entry keeps its second word too: "FIR BRAVO EXIT" gives "FIR BRAVO",
                // because the search restarts at index 4, just past "FIR ".
                if (WaypointInfo.Substring(0, endindex) == "FIR")
                {
                    endindex = WaypointInfo.IndexOf(" ", 4, System.StringComparison.Ordinal);
                    if (endindex < 0)
                    {
                        // "FIR BRAVO" has no later space, so the whole info string is the name.
                        return WaypointInfo;
                    }
                }
                // Otherwise the first word is the name, e.g. "ALPHA 12N" gives "ALPHA".
                return WaypointInfo.Substring(0, endindex);
            }
        }
    }
}
