using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASAviationCodes.ICAO;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.Text;

namespace SelnoTix.Domain.ASFlight.Entity.FlightAFTNAddresses
{
    /// <summary>
    /// A Collection of AFTN Addresses
    /// </summary>
    public class AFTNAddressesCollection : IEnumerable<ICAOAFTNAddress>, IAFTNAddressesCollection
    {
        private Collection<ICAOAFTNAddress> m_AFTNAddrCollection;

        /// <summary>
        /// Initialize a new collection of AFTN Addresses
        /// </summary>
        public AFTNAddressesCollection()
        {
            m_AFTNAddrCollection = new Collection<ICAOAFTNAddress>();
        }

        /// <summary>
        /// Return the AFTN Addresses that should be filed to, each followed by one space
        /// </summary>
        /// <returns>The AFTN Addresses</returns>
        public override string ToString()
        {
            StringBuilder builder = new StringBuilder();

            foreach (ICAOAFTNAddress address in this)
            {
                // Only EAFTNAddress entries carry ShouldFileTo, so other address types are never
                // written out.
                if (address is EAFTNAddress eAddress)
                {
                    if (eAddress.ShouldFileTo)
                    {
                        builder.Append(address.ToString());
                        // Every address is followed by a space, so a non-empty result ends with
                        // one. With no filed addresses the result is an empty string.
                        builder.Append(" ");
                    }
                }
            }

            return builder.ToString();
        }

        /// <summary>
        /// Adds an AFTN Address to the collection
        /// </summary>
        /// <param name="address">The AFTN Addrss to add</param>
        public void Add(ICAOAFTNAddress address)
        {
            // Duplicates are skipped by Contains, which uses the address type's own equality.
            if (!m_AFTNAddrCollection.Contains(address))
            {
                m_AFTNAddrCollection.Add(address);
            }

            // The Add notification is raised even when the address was already present and nothing
            // was added.
            RaiseCollectionChanged(NotifyCollectionChangedAction.Add, address);
        }

        /// <summary>
        /// All the unselected and selected AFTN Addresses
        /// </summary>
        public Collection<ICAOAFTNAddress> AllItems
        {
            get
            {
                // This returns the live inner collection, so changes made through it bypass
                // duplicate checks and raise no CollectionChanged.
                return m_AFTNAddrCollection;
            }
        }

        private void RaiseCollectionChanged(NotifyCollectionChangedAction action, object item = null)
        {
            if (CollectionChanged != null)
            {
                // NotifyCollectionChangedEventArgs would reject an item for a Reset action, so the
                // item-less constructor is used when no item is given.
                if (item != null)
                {
                    CollectionChanged(this, new NotifyCollectionChangedEventArgs(action, item));
                }
                else
                {
                    CollectionChanged(this, new NotifyCollectionChangedEventArgs(action));
                }
            }
        }

        #region IEnumerable<ICAOAFTNAddress>
        /// <summary>
        /// Gets the enumerator of the AFTN collection
        /// </summary>
        /// <returns>The AFTN collection enumerator</returns>
        public IEnumerator<ICAOAFTNAddress> GetEnumerator()
        {
            return m_AFTNAddrCollection.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return m_AFTNAddrCollection.GetEnumerator();
        }

        /// <summary>
        /// Event for changes in the collection
        /// </summary>
        public event NotifyCollectionChangedEventHandler CollectionChanged;
        #endregion
    }
}
