/*
 * Yields the eastbound NAT track publication by reading eastbound.txt from the NAT folder and
 * parsing its text with an eastbound parser given the stored date.
 */
using System;
using SelnoTix.Domain.ASNAV.Entity.OrganizedTracks;
using SelnoTix.Domain.ASNAV.Mediator.Parsers;

namespace SelnoTix.Domain.ASNAV.Adapter
{
    /// <summary>
    /// Reads the eastbound NAT track message (eastbound.txt) anew on each call.
    /// </summary>
    public class AEastboundNATTrackFileAdapter : IANATTrackFileAdapter
    {
        private readonly DateTime m_DateTime;

        public AEastboundNATTrackFileAdapter(DateTime dateTime)
        {
            m_DateTime = dateTime;
        }

        public IENATTrackPublication GetNATTrackPublication()
        {
            // Nothing is cached, so each call reads the file again, and a missing file throws from
            // File.ReadAllText.
            return new MEastboundNATTrackParser(m_DateTime).ParseFileContent(ANATTrackFileAdapter.ReadMessage("eastbound.txt"));
        }
    }
}
