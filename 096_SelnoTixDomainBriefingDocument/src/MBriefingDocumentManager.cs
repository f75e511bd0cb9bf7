/*
 * Serves briefing documents per user by sending each request to three web-service adapters.
 * Instance keeps one manager per user in a static dictionary, created lazily and guarded by a
 * lock, so an equal user always gets the same object back. GetBriefingDocuments joins every
 * adapter's documents in adapter order. GetBriefingPackage folds each adapter's package into a
 * single result through mergeDocuments.
 */
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using System.Collections.Generic;

namespace SelnoTix.Domain.BriefingDocument
{
    public partial class MBriefingDocumentManager
    {

        #region Fields

        private List<IMBriefingDocumentAdapter> m_Adapters;

        /// <summary>
        /// Keyed through the user type's own equality. It stays null until the first Instance call
        /// creates it.
        /// </summary>
        private static Dictionary<global::ASInterfaces.UserInterfaces.IUser, MBriefingDocumentManager> m_Instances = null;

        private static object m_InstanceLock = new object();

        #endregion Fields



        #region Constructors

        /// <summary>
        /// Protected so that callers go through Instance. The order in which adapters are added
        /// here fixes the order of results in both query methods.
        /// </summary>
        protected MBriefingDocumentManager(global::ASInterfaces.UserInterfaces.IUser user)
        {
            m_Adapters = new List<IMBriefingDocumentAdapter>();
            m_Adapters.Add(new MRouteSpecificChartWebServiceAdapter(user));
            m_Adapters.Add(new MRouteSpecificNOTAMSWebServiceAdapter(user));
            m_Adapters.Add(new MRouteSpecificWXWebServiceAdapter(user));
        }

        #endregion Constructors


        #region methods
        public static MBriefingDocumentManager Instance(global::ASInterfaces.UserInterfaces.IUser user)
        {

            lock (m_InstanceLock)
            {

                if (m_Instances == null)
                {

                    m_Instances = new Dictionary<global::ASInterfaces.UserInterfaces.IUser, MBriefingDocumentManager>();
                }

                // The check and the insert both run inside the lock, so two threads asking for the
                // same new user cannot each build a manager.
                if (!m_Instances.ContainsKey(user))
                {
                    m_Instances.Add(user, new MBriefingDocumentManager(user));
                }

                return m_Instances[user];

            }
        }
        public ICollection<IEBriefingDocument> GetBriefingDocuments(IEFlightSpecification flightSpec, IFlightLog flightLog, IEBriefingDocumentRequest briefingDocumentRequest)
        {
            List<IEBriefingDocument> outputDocs = new List<IEBriefingDocument>();

            foreach (IMBriefingDocumentAdapter adapter in m_Adapters)
            {
                // AddRange throws ArgumentNullException if an adapter returns null instead of an
                // empty collection.
                outputDocs.AddRange(adapter.GetDocuments(flightSpec, flightLog, briefingDocumentRequest));
            }

            return outputDocs;
        }

        public IEBriefingDocument GetBriefingPackage(IEFlightSpecification flightSpec, IFlightLog flightLog, IEBriefingDocumentRequest briefingDocumentRequest)
        {
            // Starts as null, so the first mergeDocuments call gets null as its left argument and
            // the first adapter's package as the right.
            IEBriefingDocument outputDocs = null;

            foreach (IMBriefingDocumentAdapter adapter in m_Adapters)
            {
                outputDocs = this.mergeDocuments(outputDocs, adapter.GetBriefingPackage(flightSpec, flightLog, briefingDocumentRequest));
            }

            return outputDocs;
        }

        #endregion methods

    }
}
