/*
 * View item for a waypoint. It passes the base-class fields and the usage type through from the
 * wrapped entity, using defaults when it is null. It also turns the three-character waypoint type
 * code into readable multi-line text, one line for each position it recognises.
 */
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASGeometry.Coordinates;

namespace NavigationDatabaseEditor.ViewModel.Navaids
{
    public class WaypointViewItem : NavaidViewItemBaseClass
    {
        public WaypointViewItem(EWaypoint waypoint)
        {
            Waypoint = waypoint;
        }

        /// <summary>
        /// Can be null; every property below checks for that.
        /// </summary>
        public EWaypoint Waypoint { get; }

        public override string Identifier => Waypoint != null ? Waypoint.Identifier : string.Empty;

        public override string UIR => Waypoint != null ? Waypoint.UIR : string.Empty;

        public override string FIR => Waypoint != null ? Waypoint.FIR : string.Empty;

        public override ISphericalCoordinate Position => Waypoint?.Position;

        public override string ICAO => Waypoint != null ? Waypoint.ICAO : string.Empty;

        public override int Id => Waypoint?.Id ?? 0;

        public override int PointId => Waypoint?.PointId ?? 0;

        public override double MagneticVariation => Waypoint?.MagneticVariation ?? 0.0;

        public override string Frequency => Waypoint != null ? Waypoint.Frequency : string.Empty;

        public override string Name => Waypoint != null ? Waypoint.Name : string.Empty;

        public string WaypointType => Waypoint != null ? Waypoint.WaypointType : string.Empty;

        /// <summary>
        /// Recomputed on each read from the current WaypointType.
        /// </summary>
        public string WaypointTypeText => GetWaypointTypeText(WaypointType);

        /// <summary>
        /// Falls back to Unknown when there is no waypoint.
        /// </summary>
        public EWaypoint.WaypointUsageType UsageType => Waypoint?.UsageType ?? EWaypoint.WaypointUsageType.Unknown;

        /// <summary>
        /// A plain stored flag; nothing in this class sets it.
        /// </summary>
        public override bool IsTerminalPoint { get; set; }

        public override IPoint Point => Waypoint;

        public static string GetWaypointTypeText(string waypointType)
        {
            string waypointTypeText = string.Empty;
            // Null or empty input returns an empty string before any Substring call, which would
            // otherwise throw.
            if (string.IsNullOrEmpty(waypointType))
            {
                return waypointTypeText;
            }

            // An unmatched first letter adds no text, but the second and third positions are still
            // decoded.
            switch (waypointType.Substring(0, 1))
            {
                case "A":
                    waypointTypeText += "ARC Center Fix";
                    break;
                case "C":
                    waypointTypeText += "Combined Named Intersection and RNAV Waypoint";
                    break;
                case "I":
                    waypointTypeText += "Unnamed, Charted Intersection";
                    break;
                case "M":
                    waypointTypeText += "Middle or Inner Marker as Waypoint";
                    break;
                case "N":
                    waypointTypeText += "NDB or Terminal NDB Navaid as Waypoint";
                    break;
                case "O":
                    waypointTypeText += "Outer or Back Marker as Waypoint";
                    break;
                case "R":
                    waypointTypeText += "Named Intersection";
                    break;
                case "U":
                    waypointTypeText += "Uncharted Airway Intersection";
                    break;
                case "V":
                    waypointTypeText += "VFR Waypoint";
                    break;
                case "W":
                    waypointTypeText += "RNAV Waypoint";
                    break;
            }
            if (waypointType.Length > 1)
            {
                // Trimmed, so a space here is treated as no value: no line break and no text.
                // Example "R D" gives "Named Intersection" and then "Published for Use in SID" on
                // the next line.
                var utilization = waypointType.Substring(1, 1).Trim();
                // The line break depends only on the character being non-blank. A letter that is
                // not listed below still adds a break with no text after it.
                if (!string.IsNullOrEmpty(utilization))
                {
                    waypointTypeText += string.Format("{0}", System.Environment.NewLine);
                }

                switch (utilization)
                {
                    case "A":
                        waypointTypeText += "Final Approach Fix";
                        break;
                    case "B":
                        waypointTypeText += "Initial Approach Fix and Final Approach Fix";
                        break;
                    case "C":
                        waypointTypeText += "Final Approach Course Fix";
                        break;
                    case "D":
                        waypointTypeText += "Intermediate Approach Fix";
                        break;
                    case "F":
                        waypointTypeText += "Off-Route Intersection";
                        break;
                    case "I":
                        waypointTypeText += "Initial Approach Fix";
                        break;
                    case "K":
                        waypointTypeText += "Final Approach Course Fix and Initial Approach Fix";
                        break;
                    case "L":
                        waypointTypeText += "Final Approach Course Fix and Intermediate Approach Fix";
                        break;
                    case "M":
                        waypointTypeText += "Missed Approach Fix";
                        break;
                    case "N":
                        waypointTypeText += "Initial Approach Fix and Missed Approach Fix";
                        break;
                    case "O":
                        waypointTypeText += "Oceanic Gateway Fix";
                        break;
                    case "P":
                        waypointTypeText += "Unnamed Stepdown Fix";
                        break;
                    case "R":
                        waypointTypeText += "RF Leg Fix Not at Procedure Fix";
                        break;
                    case "S":
                        waypointTypeText += "Named Stepdown Fix";
                        break;
                    case "U":
                        waypointTypeText += "FIR/UIR or Controlled Airspace Intersection";
                        break;
                    case "V":
                        waypointTypeText += "Latitude/Longitude Fix, Half Degree of Latitude";
                        break;
                    case "W":
                        waypointTypeText += "Latitude/Longitude Fix, Half Degree of Longitude";
                        break;
                }
            }
            if (waypointType.Length > 2)
            {
                // Third position; the same trim and line-break rule as the second position
                // applies.
                var reporting = waypointType.Substring(2, 1).Trim();
                if (!string.IsNullOrEmpty(reporting))
                {
                    waypointTypeText += string.Format("{0}", System.Environment.NewLine);
                }

                switch (reporting)
                {
                    case "D":
                        waypointTypeText += "Published for Use in SID";
                        break;
                    case "E":
                        waypointTypeText += "Published for Use in STAR";
                        break;
                    case "F":
                        waypointTypeText += "Published for Use in Approach Procedures";
                        break;
                    case "G":
                        waypointTypeText += "Source provided Enroute Waypoint";
                        break;
                    case "Z":
                        waypointTypeText += "Published for Use in Multiple Terminal Procedure Types";
                        break;
                }
            }
            // Empty when no position matched, for example for "XYZ" or three spaces.
            return waypointTypeText;
        }
    }
}
