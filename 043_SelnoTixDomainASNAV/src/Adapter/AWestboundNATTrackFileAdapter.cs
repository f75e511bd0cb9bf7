/*
 * Yields the westbound NAT track publication by reading westbound.txt from the NAT folder and
 * parsing its text with a westbound parser given the stored date.
 */
using System;
using SelnoTix.Domain.ASNAV.Entity.OrganizedTracks;
using SelnoTix.Domain.ASNAV.Mediator.Parsers;

namespace SelnoTix.Domain.ASNAV.Adapter
{
    /// <summary>
    /// Reads the westbound NAT track message (westbound.txt) anew on each call.
    /// </summary>
    public class AWestboundNATTrackFileAdapter : IANATTrackFileAdapter
    {
        private readonly DateTime m_DateTime;

        public AWestboundNATTrackFileAdapter(DateTime dateTime)
        {
            m_DateTime = dateTime;
        }

        public IENATTrackPublication GetNATTrackPublication()
        {
            // Nothing is cached, so each call reads the file again, and a missing file throws from
            // File.ReadAllText.
            return new MWestboundNATTrackParser(m_DateTime).ParseFileContent(ANATTrackFileAdapter.ReadMessage("westbound.txt"));
        }
    }
}
