using System;

namespace SelnoTix.Utility.OceanicTrackParser.General
{
    /// <summary>The UTC period a track message names; MinValue where the message gives none or it cannot be read.</summary>
    public class TrackValidity
    {
        public DateTime ValidFrom { get; set; }
        public DateTime ValidTo { get; set; }
    }
}
