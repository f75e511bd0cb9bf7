/*
 * Holds map-enabled items; by default, each added item replaces the whole collection. Add and
 * Clear take a private lock so that calls running at the same time do not interleave clearing and
 * adding. Items returns the underlying list itself, so reading or changing it from outside does
 * not take that lock.
 */
using System.Collections.Generic;

using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Controller.FlightDataController
{
    public class MapItemCollection
    {
        #region Private Fields
        private ICollection<IMapEnabledItem> m_Items;
        private object m_collectionLcok = new object();
        #endregion Private Fields

        #region Constructors/Destructors
        public MapItemCollection()
        {
            m_Items = new List<IMapEnabledItem>();
        }
        #endregion Constructors/Destructors

        #region Public Methods
        public void Add(IMapEnabledItem item, bool persistExistingItems = false)
        {
            lock (m_collectionLcok)
            {
                // With the default false, each Add leaves exactly one item; passing true appends
                // instead, and duplicates are kept.
                if (persistExistingItems == false) { m_Items.Clear(); }

                m_Items.Add(item);
            }
        }
        #endregion Public Methods

        #region Properties
        public ICollection<IMapEnabledItem> Items
        {
            get
            {
                return m_Items;
            }
        }
        #endregion Properties

        public void Clear()
        {
            lock (m_collectionLcok)
            {
                m_Items.Clear();
            }
        }
    }
}
