/*
 * Three lists of DirectionTypeData: outbound tracks, segment tracks and inbound tracks.
 */
using System.Collections.Generic;

namespace SelnoTix.Domain.BelvaTo
{
    public struct TracksData
    {
        public List<DirectionTypeData> OutboundTrackDataList;
        public List<DirectionTypeData> SegmentTrackDataList;
        public List<DirectionTypeData> InboundTrackDataList;
    }
}
