/*
 * Holds a validity window that defaults to the widest possible range, so an unset window never
 * expires.
 */
using System;

namespace SelnoTix.Domain.OceanicTrackParser.Entities
{
    
    public class TrackValidity
    {
        public TrackValidity()
        {
            this.ValidFrom = DateTime.MinValue;
            this.ValidTo = DateTime.MaxValue;
        }
        public DateTime ValidFrom { get; set; }
        public DateTime ValidTo { get; set; }
    }
}
