using System.Collections.Generic;
using SelnoTix.Domain.ASInterfaces.Entity_Interfaces;
using SelnoTix.Utility.ASAviationCodes.ICAO;

namespace SelnoTix.Domain.ASNAV.Entity
{
    /// <summary>
    /// Navigation set
    /// </summary>
    public class ENAVSet
    {
        private Dictionary<int, INAVBase> m_NAVSet;
        /// <summary>
        /// This index groups points by navigation code, because several points can share one code.
        /// </summary>
        private Dictionary<string, List<INAVBase>> navCodeIndex =  new Dictionary<string, List<INAVBase>>();

        /// <summary>
        /// Default constructor
        /// </summary>
        public ENAVSet()
        {
            this.m_NAVSet = new Dictionary<int, INAVBase>();
        }
        /// <summary>
        /// Special constructor
        /// </summary>
        /// <param name="navSet">Navigation Set</param>
        public ENAVSet(Dictionary<int, INAVBase> navSet)
        {
            // The dictionary passed in is stored as it is, not copied, and the code index is built
            // from what it holds at construction.
            this.m_NAVSet = navSet;
            foreach( var point in navSet.Values)
            {
                OnAddNav(point);
            }
        }

        /// <summary>
        /// Add navigation item
        /// </summary>
        /// <param name="newNAV">Navigation item</param>
        /// <returns>True if the navigation item was added</returns>
        public bool AddNAV(ENAVBase newNAV)
        {
            // Points are keyed by Number, and a duplicate Number is rejected with false.
            if (newNAV == null || this.m_NAVSet.ContainsKey(newNAV.Number))
            {
                return false;
            }
            this.m_NAVSet.Add(newNAV.Number, newNAV);
            OnAddNav(newNAV);
            return true;
        }

        /// <summary>
        /// Every point added must go through here, or GetByName will not find it.
        /// </summary>
        private void OnAddNav(INAVBase newNAV)
        {
            // Add to index
            if( !navCodeIndex.ContainsKey(newNAV.NAVId.NAVId.Code))
            {
                navCodeIndex.Add(newNAV.NAVId.NAVId.Code, new List<INAVBase>());
            }
            navCodeIndex[newNAV.NAVId.NAVId.Code].Add(newNAV);
        }

        /// <summary>
        /// Set of navigation points
        /// </summary>
        public IDictionary<int, INAVBase> NAVSet 
        {
            // Adding to this dictionary directly skips the code index, so GetByName will not
            // return points added that way.
            get { return this.m_NAVSet; } 
        }

        /// <summary>
        /// Get navigation points by name
        /// </summary>
        /// <param name="code">ICAO code</param>
        /// <returns>List of navigation points</returns>
        public List<INAVBase> GetByName(string code)
        {
            if(navCodeIndex.ContainsKey(code))
            {
                // This returns the indexed list itself, so a caller that changes it changes the
                // index.
                return navCodeIndex[code];
            }
            // An unknown code gives a new empty list, not null.
            return new List<INAVBase>();
        }
    }
}
