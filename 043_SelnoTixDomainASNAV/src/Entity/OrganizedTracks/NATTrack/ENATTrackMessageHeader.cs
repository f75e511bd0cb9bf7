using System;

namespace SelnoTix.Domain.ASNAV.Entity.OrganizedTracks.NATTrack
{
    /// <summary>
    /// The head of one part of a NAT track message: "(NAT-1/3 TRACKS FLS 310/390 INCLUSIVE" and
    /// "FEB 13/1130Z TO FEB 13/1900Z".
    /// </summary>
    public class ENATTrackMessageHeader
    {
        public ENATTrackMessageHeader()
        {
            Validity = new ENATTrackMessageValidity();
            FLSLine = new ENATTrackFLSLine();
        }

        public int PartNumber { get; set; }
        public int PartCount { get; set; }
        public ENATTrackMessageValidity Validity { get; set; }
        public ENATTrackFLSLine FLSLine { get; set; }
    }

    /// <summary>
    /// The time (UTC) the tracks of the message are valid.
    /// </summary>
    public class ENATTrackMessageValidity
    {
        public DateTime ValidFrom { get; set; }
        public DateTime ValidTo { get; set; }
    }

    /// <summary>
    /// The flight levels the tracks span, both included.
    /// </summary>
    public class ENATTrackFLSLine
    {
        public int MinimumLevel { get; set; }
        public int MaximumLevel { get; set; }
    }
}
