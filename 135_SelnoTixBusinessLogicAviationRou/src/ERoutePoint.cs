/*
 * Holds one point of a route with its position, variation, FIR data, flight level and fuel flow,
 * and offers it for map display through DisplayCoordinate and DisplayName. Name, FIR and AirwayId
 * fall back to values parsed from the free text WaypointInfo whenever their backing field is
 * empty, and a non-empty parse is kept in that field. The parsers work on single spaces: Name
 * takes the leading part, AirwayId the last word and FIR the third word from the end.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASGeometry.Primitives;
using System;
using System.Linq;

namespace SelnoTix.Business.Logic.Aviation.Route
{
    public class ERoutePoint : IERoutePoint, IMapEnabledItem
    {
        private string m_FIR;
        private string m_Name;
        private string m_AirwayId;

        #region IERoutePoint Member

        public string PointId { get; set; }

        public ASPoint Position { get; set; }

        public int Variation { get; set; }

        public string Name
        {
            get
            {
                // An empty parse leaves the field empty, so the next get parses again; setting
                // null or an empty string re-enables the fallback for all three properties.
                if (string.IsNullOrEmpty(m_Name) && !string.IsNullOrEmpty(this.WaypointInfo))
                {
                    m_Name = GetNameFromWaypointInfo(this.WaypointInfo);
                }
                return m_Name;
            }
            set { m_Name = value; }
        }

        public string FIR
        {
            get
            {
                if (string.IsNullOrEmpty(m_FIR) && !string.IsNullOrEmpty(this.WaypointInfo))
                {
                    m_FIR = GetFIRFromWaypointInfo(this.WaypointInfo);
                }
                return m_FIR;
            }
            set { m_FIR = value; }
        }

        public string FromFIR { get; set; }

        public string ToFIR { get; set; }

        public string FlightLevel { get; set; }

        public string AirwayId
        {
            get
            {
                if (string.IsNullOrEmpty(m_AirwayId) && !string.IsNullOrEmpty(this.WaypointInfo))
                {
                    m_AirwayId = GetAirwayIdFromWaypointInfo(this.WaypointInfo);
                }
                return m_AirwayId;
            }
            set { m_AirwayId = value; }
        }
        #endregion

        #region IMapEnabledItem Member
        public ICoordinate DisplayCoordinate
        {
            get { return Position.Coordinate; }
        }

        public string DisplayName
        {
            get { return PointId; }
        }

        public string AdditionalDisplayInfo { get; set; }
        #endregion

        public string WaypointInfo { get; set; }

        public int FuelFlowPerHour { get; set; }

        #region Private Helper methods
        /// <summary>
        /// Walks the reversed text, dropping the last word, then the second-to-last, and returns
        /// the next word restored to reading order. So "AB CD EF GH" gives "CD" and "AB CD EF"
        /// gives "AB". A text of one or two words, or one ending in a space, gives an empty string.
        /// </summary>
        private string GetFIRFromWaypointInfo(string waypointInfo)
        {
            if (string.IsNullOrEmpty(waypointInfo.Trim()))
                return string.Empty;

            //end of first string
            var x = waypointInfo.IndexOf(" ", StringComparison.Ordinal);
            if (x > 0)
            {
                var reversed = new string(waypointInfo.Reverse().ToArray());
                //end of first reversed string -> important part is in the reversed string
                x = reversed.IndexOf(" ", StringComparison.Ordinal);
                if (x > 0 && x < reversed.Length)
                {
                    reversed = reversed.Substring(x).Trim();
                    //end of second reversed string -> fir name
                    x = reversed.IndexOf(" ", StringComparison.Ordinal);
                    if (x > 0 && x < reversed.Length)
                    {
                        reversed = reversed.Substring(x).Trim();

                        // When no third space from the end exists, IndexOf returns -1 and the
                        // whole remaining text is taken.
                        var y = reversed.IndexOf(" ", StringComparison.Ordinal);
                        return
                            new string(reversed.Substring(0, y < 0 ? reversed.Length : y).Reverse()
                                .ToArray());
                    }
                }
            }
            return string.Empty;
        }

        /// <summary>
        /// If "FIR" occurs after the first character and text follows it, everything up to and
        /// including it is returned, e.g. "AB CD FIR EF" gives "AB CD FIR". With "FIR" at the very
        /// end, or with no "FIR", the first word is returned, as "AB CD" gives "AB". Text with no
        /// space after its first character is returned whole.
        /// </summary>
        private string GetNameFromWaypointInfo(string waypointInfo)
        {
            if (string.IsNullOrEmpty(waypointInfo.Trim()))
                return string.Empty;

            var x = 0;
            if (waypointInfo.IndexOf("FIR") > 0)
            {
                x = waypointInfo.IndexOf("FIR") + 3;
                if (waypointInfo.Length > x )
                {
                    return waypointInfo.Substring(0, x);
                }
            }

            x = waypointInfo.IndexOf(" ");
            if (x > 0 && waypointInfo.Length > x )
            {
                return waypointInfo.Substring(0, x);
            }
            else
            {
                return waypointInfo;
            }
        }

        /// <summary>
        /// Returns the text after the last space, e.g. "AB CD EF" gives "EF". A trailing space
        /// yields an empty string, as does text with no space or only a leading one.
        /// </summary>
        private string GetAirwayIdFromWaypointInfo(string waypointInfo)
        {
            if (string.IsNullOrEmpty(waypointInfo.Trim()))
                return string.Empty;

            //end of first string
            if (waypointInfo.IndexOf(" ", StringComparison.Ordinal) > 0)
            {
                var reversed = new string(waypointInfo.Reverse().ToArray());

                return
                    new string(reversed.Substring(0, reversed.IndexOf(" ", StringComparison.Ordinal)).Reverse().ToArray());
            }
            return string.Empty;
        } 
        #endregion
    }
}
