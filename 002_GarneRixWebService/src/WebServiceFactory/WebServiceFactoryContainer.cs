/*
 * Holds process-wide factory lookups: a Unity container that WebServiceFactoryFacade registers
 * into, and a dictionary keyed by name that GetFactory reads under a lock.
 */
using System;
using System.Collections.Generic;
using GarneRixWebService.Interfaces;
using Unity;

namespace GarneRixWebService.WebServiceFactory
{
    public static class WebServiceFactoryContainer
    {
        /// <summary>
        /// Values are stored as object and cast back on lookup. An entry whose value does not
        /// implement IWebServiceFactory&lt;TChannel&gt; for its key's type makes GetFactory throw
        /// InvalidCastException.
        /// </summary>
        private static Dictionary<string, object> m_FactoryContainer;
        private static readonly object m_FactoryContainer_LockObject = new object();

        static WebServiceFactoryContainer()
        {
            WebServiceFactories = new UnityContainer();
            m_FactoryContainer = new Dictionary<string, object>();
        }

        public static UnityContainer WebServiceFactories { get; set; }

        public static IWebServiceFactory<TChannel> GetFactory<TChannel>() where TChannel : class
        {
            // The lock keeps lookups from overlapping with changes to the dictionary, because
            // Dictionary does not support reads during concurrent writes.
            lock (m_FactoryContainer_LockObject)
            {
                string channelName = typeof(TChannel).FullName;

                if (m_FactoryContainer.ContainsKey(channelName))
                {
                    var factory = (IWebServiceFactory<TChannel>)m_FactoryContainer[channelName];

                    return factory;
                }

                // For example, a missing IRWAService factory reports
                // "GarneRixWebService.RunwayAnalysisGarneRixServiceReference.IRWAService".
                throw new Exception(string.Format("The requested web service factory for channel type: {0} has not been added to the web service factory container", channelName));
            }
        }
    }
}
