/*
 * A single lazily created instance is shared by all callers. On first access it records the
 * current UTC time and builds one eastbound and one westbound track file adapter from that time.
 * Each getter forwards to its adapter's GetNATTrackPublication, so the timestamp stays fixed for
 * the life of the instance.
 */
using SelnoTix.Domain.ASNAV.Adapter;
using SelnoTix.Domain.ASNAV.Entity.OrganizedTracks;
using System;

namespace SelnoTix.Domain.ASNAV.Mediator
{
    public sealed class MNATTrackManager
    {
        /// <summary>
        /// Lazy&lt;T&gt; in its default mode runs the private constructor once, even when the first
        /// accesses to Instance happen concurrently.
        /// </summary>
        private static readonly Lazy<MNATTrackManager> s_Instance =
            new Lazy<MNATTrackManager>(() => new MNATTrackManager());

        private readonly IANATTrackFileAdapter m_EastboundNATTrackAdapter;
        private readonly IANATTrackFileAdapter m_WestboundNATTrackAdapter;
        public static MNATTrackManager Instance => s_Instance.Value;

        private DateTime m_DateTime;

        private MNATTrackManager()
        {
            // This must be assigned before the two Create calls below, because both adapters are
            // built from m_DateTime.
            m_DateTime = DateTime.UtcNow;

            m_EastboundNATTrackAdapter = CreateEastboundNATTrackAdapter();
            m_WestboundNATTrackAdapter = CreateWestboundNATTrackAdapter();
        }

        public IENATTrackPublication GetEastboundNatTrackPublication()
        {
            return m_EastboundNATTrackAdapter.GetNATTrackPublication();
        }

        public IENATTrackPublication GetWestboundNatTrackPublication()
        {
            return this.m_WestboundNATTrackAdapter.GetNATTrackPublication();
        }

        private IANATTrackFileAdapter CreateEastboundNATTrackAdapter()
        {
            return new AEastboundNATTrackFileAdapter(m_DateTime);
        }

        private IANATTrackFileAdapter CreateWestboundNATTrackAdapter()
        {
            return new AWestboundNATTrackFileAdapter(m_DateTime);
        }
    }
}
