using System;
using System.Collections;
using System.Collections.Generic;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Domain.ASMediator
{
    /// <summary>
    /// Holds the data of one adapter keyed by identifier. The adapter is read on first use and
    /// again after Clean.
    /// </summary>
    public class MGenericRepository<IdentifierType, DataType> : IMGenericRepository<IdentifierType, DataType>
        where IdentifierType : IEquatable<IdentifierType>
        where DataType : Identifiable<IdentifierType>, IEquatable<DataType>
    {
        private readonly IMGenericAdapter<IdentifierType, DataType> r_Adapter;
        private Dictionary<IdentifierType, DataType> m_Data;
        private readonly object m_Lock = new object();

        public MGenericRepository(IMGenericAdapter<IdentifierType, DataType> adapter)
        {
            r_Adapter = adapter;
        }

        /// <summary>
        /// The loaded data; reading it loads the adapter's data when not yet loaded.
        /// </summary>
        protected Dictionary<IdentifierType, DataType> data
        {
            get
            {
                lock (m_Lock)
                {
                    if (m_Data == null)
                    {
                        var loaded = new Dictionary<IdentifierType, DataType>();
                        foreach (DataType item in r_Adapter.GetAllData())
                        {
                            loaded[item.GetIdentifier()] = item;
                        }
                        m_Data = loaded;
                    }
                    return m_Data;
                }
            }
        }

        protected IMGenericAdapter<IdentifierType, DataType> adapter => r_Adapter;

        /// <summary>
        /// Returns default (null) for an unknown key.
        /// </summary>
        public DataType GetData(IdentifierType key)
            => data.TryGetValue(key, out DataType value) ? value : default(DataType);

        public bool ContainsKey(IdentifierType key)
            => data.ContainsKey(key);

        public bool ContainsValue(DataType value)
            => data.ContainsValue(value);

        public ICollection<DataType> GetAllData()
            => new List<DataType>(data.Values);

        /// <summary>
        /// Drops the loaded data and cleans the adapter; the next read loads again.
        /// </summary>
        public virtual void Clean()
        {
            lock (m_Lock)
            {
                m_Data = null;
            }
            r_Adapter.Clean();
        }

        public IEnumerator<DataType> GetEnumerator()
            => GetAllData().GetEnumerator();

        IEnumerator IEnumerable.GetEnumerator()
            => GetEnumerator();
    }
}
