using System.Collections.Generic;
using SelnoTix.Domain.ASInterfaces.Entity_Interfaces;

namespace SelnoTix.Domain.ASNAV.Entity
{
    /// <summary>
    /// Set of standard routes
    /// </summary>
    public class EStandardRouteSet
    {
        #region Private members
        private Dictionary<int, IEStandardRoute> m_StandardRouteSet;
        #endregion Private members

        #region Constructor
        /// <summary>
        /// Default constructor
        /// </summary>
        public EStandardRouteSet()
        {
            this.m_StandardRouteSet = new Dictionary<int, IEStandardRoute>();
        }

        /// <summary>
        /// Special constructor
        /// </summary>
        /// <param name="standardRouteSet">Set of standard routes</param>
        public EStandardRouteSet(Dictionary<int, IEStandardRoute> standardRouteSet)
        {
            // The dictionary passed in is stored as it is, not copied, so later changes on either
            // side are visible to the other.
            this.m_StandardRouteSet = standardRouteSet;
        }
        #endregion Constructor

        /// <summary>
        /// Add standard route
        /// </summary>
        /// <param name="newstandardRoute">Standard route</param>
        /// <returns>True if the standard route was added</returns>
        public bool AddStandardRoute(IEStandardRoute newstandardRoute)
        {
            if (newstandardRoute == null || newstandardRoute.Id <= 0 || this.m_StandardRouteSet.ContainsKey(newstandardRoute.Id))
            {
                return false;
            }
            this.m_StandardRouteSet.Add(newstandardRoute.Id, newstandardRoute);
            return true;
        }

        /// <summary>
        /// Set of standard routes
        /// </summary>
        public IDictionary<int, IEStandardRoute> StandardRouteSet 
        { 
            get { return this.m_StandardRouteSet; }
        }
    }
}
