/*
 * Shared corporate location for an account that also carries a departure time and an optional
 * navigation database strategy. Both are fixed at construction and exposed read-only.
 */
using ASInterfaces.UserInterfaces;
using System;

namespace SelnoTix.Domain.ASLocation.Location.Derived_Location_types
{
    public class MNAVLocation : MSharedCorporateLocation
    {
        /**
         * we need to store DepartureTime so different dates for departure can
         * access different navigation databases.
         */
        private DateTime m_DepartureTime;
        /// <summary>
        /// Stays null when the constructor's optional argument is omitted, so readers of Strategy
        /// must handle null.
        /// </summary>
        private MNavigationDatabaseLocationStrategy m_Strategy;

        public MNAVLocation(DateTime departureTime, IAccount account,
            MNavigationDatabaseLocationStrategy strategy = null) : base(account)
        {
            m_DepartureTime = departureTime;
            m_Strategy = strategy; 
        }
        public DateTime DepartureTime 
        {
            get
            {
                return m_DepartureTime;
            }
        }
        public MNavigationDatabaseLocationStrategy Strategy
        {
            get
            {
                return m_Strategy;
            }
        }
    }
}
