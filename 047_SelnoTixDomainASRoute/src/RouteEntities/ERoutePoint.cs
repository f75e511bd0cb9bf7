/*
 * Holds one route point for map display: position, identifiers, flight level, fuel flow and a
 * free-text WaypointInfo. Name, FIR and AirwayId are parsed lazily from WaypointInfo whenever they
 * are read while their backing field is empty. A non-empty parse result is cached; an empty one is
 * re-parsed on each read.
 */
using System;
using System.Linq;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASGeometry.Primitives;

namespace SelnoTix.Domain.ASRoute.RouteEntities
{
    public class ERoutePoint : IERoutePoint, IMapEnabledItem
    {
        public string PointId { get; set; }
        public ASPoint Position { get; set; }
        public int Variation { get; set; }
        private string m_Name;
        public string Name
        {
            get
            {
                // An explicitly set value always wins; parsing happens only while the field is
                // empty and WaypointInfo has text.
                if (string.IsNullOrEmpty(m_Name) && !string.IsNullOrEmpty(WaypointInfo))
                {
                    m_Name = GetNameFromWaypointInfo(WaypointInfo);
                }

                return m_Name;
            }

            set { m_Name = value; }
        }

        private string m_FIR;
        public string FIR
        {
            get
            {
                if (string.IsNullOrEmpty(m_FIR) && !string.IsNullOrEmpty(WaypointInfo))
                {
                    m_FIR = GetFIRFromWaypointInfo(WaypointInfo);
                }

                return m_FIR;
            }

            set { m_FIR = value; }
        }

        [Obsolete]
        public string FromFIR { get; set; }

        [Obsolete]
        public string ToFIR { get; set; }

        public string FlightLevel { get; set; }

        private string m_AirwayId;
        public string AirwayId
        {
            get
            {
                if (string.IsNullOrEmpty(m_AirwayId) && !string.IsNullOrEmpty(WaypointInfo))
                {
                    m_AirwayId = GetAirwayIdFromWaypointInfo(WaypointInfo);
                }

                return m_AirwayId;
            }

            set { m_AirwayId = value; }
        }

        public ICoordinate DisplayCoordinate
        {
            get { return Position.Coordinate; }
        }

        public string DisplayName
        {
            // The map label is PointId, not the parsed Name.
            get { return PointId; }
        }

        public string AdditionalDisplayInfo { get; set; }

        public string WaypointInfo { get; set; }

        public int FuelFlowPerHour { get; set; }

        /// <summary>
        /// Returns the third space-separated token from the end, working on the reversed string:
        /// drop the last token, drop the next, then read up to the following space. Example: "P Q R
        /// S" reverses to "S R Q P", becomes "R Q P", then "Q P", giving "Q". Fewer than three
        /// tokens, or a leading space, gives an empty string.
        /// </summary>
        private string GetFIRFromWaypointInfo(string waypointInfo)
        {
            if (string.IsNullOrEmpty(waypointInfo.Trim()))
            {
                return string.Empty;
            }

            var position = waypointInfo.IndexOf(" ", StringComparison.Ordinal);

            if (position > 0)
            {
                //0HDOM 54.600472 10434971 N 1300046 E FIR ENBD AWY



                var reverse = new string(waypointInfo.Reverse().ToArray());
                position = reverse.IndexOf(" ", StringComparison.Ordinal);

                if (position > 0 && position < reverse.Length)
                {
                    reverse = reverse.Substring(position).Trim();
                    position = reverse.IndexOf(" ", StringComparison.Ordinal);
                    if (position > 0 && position < reverse.Length)
                    {
                        reverse = reverse.Substring(position).Trim();

                        var firLength = reverse.IndexOf(" ", StringComparison.Ordinal);
                        if (firLength < 0)
                        {
                            firLength = reverse.Length;
                        }

                        return new string(reverse.Substring(0, firLength).Reverse().ToArray());
                    }
                }
            }

            return string.Empty;
        }

        /// <summary>
        /// If "FIR" occurs after the first character with more text following, returns everything
        /// up to and including it; otherwise returns the first token, or the whole string when no
        /// space follows the first character. Example: "P FIR Q" gives "P FIR"; "P Q" gives "P".
        /// </summary>
        private string GetNameFromWaypointInfo(string waypointInfo)
        {
            if (string.IsNullOrEmpty(waypointInfo.Trim()))
            {
                return string.Empty;
            }

            var position = 0;
            // User defined waypoint

            if (waypointInfo.IndexOf("FIR") > 0)
            {
                position = waypointInfo.IndexOf("FIR") + 3;

                if (waypointInfo.Length > position)
                {
                    return waypointInfo.Substring(0, position);
                }
            }

            position = waypointInfo.IndexOf(" ");

            if (position > 0 && waypointInfo.Length > position)
            {
                return waypointInfo.Substring(0, position);
            }

            return waypointInfo;
        }

        /// <summary>
        /// Returns the last space-separated token, read as the text before the first space of the
        /// reversed string; "P Q R" gives "R". Without a space after the first character, the
        /// result is empty.
        /// </summary>
        private string GetAirwayIdFromWaypointInfo(string waypointInfo)
        {
            if (string.IsNullOrEmpty(waypointInfo.Trim()))
            {
                return string.Empty;
            }

            if (waypointInfo.IndexOf(" ", StringComparison.Ordinal) > 0)
            {
                var reverse = new string(waypointInfo.Reverse().ToArray());

                return
                    new string(reverse.Substring(0, reverse.IndexOf(" ", StringComparison.Ordinal))
                        .Reverse().ToArray());
            }

            return string.Empty;
        }
    }
}
