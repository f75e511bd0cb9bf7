/*
 * Defines a data-contract-serializable cache of recently used draft flights, where each item
 * records a file name, full path and source and compares by value.
 */
using SelnoTix.Domain.ServiceInterfaces.Entity;
using System;
using System.Collections.ObjectModel;
using System.Runtime.Serialization;

namespace SelnoTix.Domain.DraftFlight.Entity
{
    [DataContract(Name = "RecentDraftFlightCache")]
    public class ERecentDraftFlightCache
    {
        private ObservableCollection<ERecentDraftFlightItem> recentDraftFlights;

        public ERecentDraftFlightCache()
        {
            // Starts with an empty list, so a newly built cache exposes a collection rather than
            // null.
            recentDraftFlights = new ObservableCollection<ERecentDraftFlightItem>();
        }

        [DataMember]
        public ObservableCollection<ERecentDraftFlightItem> RecentDraftFlights
        {
            get { return recentDraftFlights; }
            set { recentDraftFlights = value; }
        }
    }

    [DataContract(Name = "RecentDraftFlight")]
    public class ERecentDraftFlightItem : IEquatable<ERecentDraftFlightItem>
    {
        [DataMember]
        public string Filename { get; set; }
        [DataMember]
        public string FullPath { get; set; }
        [DataMember]
        public DraftFlightSource Source { get; set; }

        public override string ToString()
        {
            return Filename;
        }

        /// <summary>
        /// Two items match only when file name, full path and source are all equal, with strings
        /// compared case-sensitively; a null argument gives false.
        /// </summary>
        public bool Equals(ERecentDraftFlightItem other)
        {
            return (other != null &&
                Filename == other.Filename &&
                FullPath == other.FullPath &&
                Source == other.Source);
        }
    }
}
