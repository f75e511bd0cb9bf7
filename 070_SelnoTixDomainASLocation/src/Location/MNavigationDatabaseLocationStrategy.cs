/*
 * Records whether a navigation database is chosen automatically or manually, plus an optional file
 * name. The constructor sets both once, and they are only read afterward.
 */
using SelnoTix.Utility.ASIoUtility;

namespace SelnoTix.Domain.ASLocation.Location
{
    public class MNavigationDatabaseLocationStrategy
    {
        private StrategyType m_Strategy;
        private ASFileName m_ManualName;

        public enum StrategyType { Automatic, Manual }

        public MNavigationDatabaseLocationStrategy(StrategyType strategy, ASFileName fileName = null)
        {
            this.m_Strategy = strategy;
            // The name defaults to null and is stored as given, even when the strategy is
            // Automatic.
            this.m_ManualName = fileName;
        }

        public StrategyType Strategy
        {
            get { return this.m_Strategy; }
        }

        public ASFileName FileName
        {
            get { return m_ManualName; }
        }
    }
}
