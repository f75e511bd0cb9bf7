/*
 * Carries one parsed track: its message body, main route, identifier, later routes, validity
 * window and validation result. TrackOrder derives a sort key from the identifier and body, and
 * the parser's message and error listings sort by it.
 */
using System;
using System.Linq;

namespace SelnoTix.Domain.OceanicTrackParser.Entities
{
    
    public class PacotsTrack
    {
        public string Body { get; set; }
        public PacotsRoute Route { get; set; }
        public OrganizedTrackIdentifier Identifier { get; set; }
        public PostRouteInfo PostRouteInfo { get; set; }
        public TrackValidity Validity { get; set; }
        public int TrackOrder {
            get
            {
                if (this.Identifier == null || string.IsNullOrEmpty(this.Identifier.Identifier) || string.IsNullOrEmpty(this.Identifier.Name))
                {
                    return 9999;
                }

                // Numeric identifiers count by value and others by the code of their first
                // character, so "12" gives 12 and "A" gives 65; a body containing "TDM TRK " adds
                // 100, making "A" 165. Missing parts or a key of 0 give 9999, which sorts last.
                var orderNumber = 0;

                int track;
                if (int.TryParse(this.Identifier.Identifier, out track))
                {
                    orderNumber += track;
                }
                else
                {
                    orderNumber += this.Identifier.Identifier.ToCharArray().First();
                }

                if (orderNumber == 0)
                {
                    return 9999;
                }

                if (!string.IsNullOrEmpty(this.Body) && this.Body.Contains("TDM TRK "))
                {
                    orderNumber += 100;
                }
                return orderNumber;
            } 
        }
        
        public bool IsValid { get; set; }

        public string ValidationText { get; set; }
    }
}
