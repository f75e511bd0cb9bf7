using System.Collections.Generic;
using SelnoTix.Domain.ASInterfaces.Entity_Interfaces;

namespace SelnoTix.Domain.ASNAV.Entity
{
    /// <summary>
    /// Set of RAD FL limits
    /// </summary>
    public class ERADFLLimitSet
    {
        #region Private members
        private Dictionary<int, IRADFLLimit> m_RADFLLimitSet;
        #endregion Private members

        #region Constructor
        /// <summary>
        /// Default constructor
        /// </summary>
        public ERADFLLimitSet()
        {
            this.m_RADFLLimitSet = new Dictionary<int, IRADFLLimit>();
        }

        /// <summary>
        /// Special constructor
        /// </summary>
        /// <param name="radFLLimitSet">Set of RAD FL limits</param>
        public ERADFLLimitSet(Dictionary<int, IRADFLLimit> radFLLimitSet)
        {
            // The dictionary passed in is stored as it is, not copied.
            this.m_RADFLLimitSet = radFLLimitSet;
        }

        #endregion Constructor

        /// <summary>
        /// Add RAD FL limit
        /// </summary>
        /// <param name="newRADFLLimit">RAD FL limit</param>
        /// <returns>True if the RAD FL limit was added</returns>
        public bool AddRADFLLimit(IRADFLLimit newRADFLLimit)
        {
            if (newRADFLLimit == null || newRADFLLimit.Id <= 0 || this.m_RADFLLimitSet.ContainsKey(newRADFLLimit.Id))
            {
                return false;
            }
            this.m_RADFLLimitSet.Add(newRADFLLimit.Id, newRADFLLimit);
            return true;
        }

        /// <summary>
        /// Set of RAD FL limits
        /// </summary>
        public IDictionary<int, IRADFLLimit> RADFLLimitSet 
        { 
            get { return this.m_RADFLLimitSet; }
        }
    }
}
