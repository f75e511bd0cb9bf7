/*
 * Manages PerfSVC SOAP proxies for the APG service and the login that goes with them. APGSafeProxy
 * keeps APGProxyData entries keyed from zero, currently one. Changing proxy or reading
 * AlternativeProxy advances a round-robin index and resets the selected entry. Each APGProxyData
 * owns one PerfSVC bound to the configured address and logs in lazily when its CustomerProfile is
 * read, retrying up to three times and logging in again after 25 minutes.
 */
using System;
using System.Collections.Generic;
using System.Web.Services;
using System.Web.Services.Protocols;
using SelnoTix.Domain.ASRWAnalysis.APGServiceProxy;
using SelnoTix.Domain.ASRWAnalysis.Entity.APG;
using SelnoTix.Domain.ASRWAnalysis.Exceptions;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.Length;
using System.Linq;
using System.Configuration;
using System.Threading;

namespace SelnoTix.Domain.ASRWAnalysis.Entity.Mediator.Adapter
{
    internal class APGSafeProxy
    {
        int m_CurrentProxyIndex = 0;
        /// <summary>
        /// Keys run from 0 to Count-1, so the modulo in reInitialiseProxy always lands on an
        /// existing key.
        /// </summary>
        Dictionary<int, APGProxyData> m_APGServiceProxies= null;

        private ASLog m_Log = null;

        internal APGSafeProxy( string userAccount, string integratorLogin, string integratorPassword)
        {
            m_Log = ASLogManager.Instance.GetLogger(typeof(APGSafeProxy));
            m_APGServiceProxies = new Dictionary<int, APGProxyData>();
            // Only entry 0 is created, so rotation always returns to index 0 and changing proxy
            // just resets that entry.
            m_APGServiceProxies.Add(0, new APGProxyData(userAccount, integratorLogin, integratorPassword, GetAddress()));
            // With one entry the index stays 0, because (0+1) % 1 = 0, and the entry created just
            // above is reset a second time.
            reInitialiseProxy();
        }

        private string GetAddress()
        {
            // The address is chosen in order: PerfSVCServiceEndpointAddress if it is not blank,
            // else apgAddress if it is not null or empty, else this default. A whitespace-only
            // apgAddress is therefore still used as given.
            string result = "https://cloud.apgdata.com/MobilePerform4/PerfSVC.asmx";
            string customURL = ConfigurationManager.AppSettings["apgAddress"];
            string endpointOverride = ConfigurationManager.AppSettings["PerfSVCServiceEndpointAddress"];

            if (!string.IsNullOrWhiteSpace(endpointOverride))
            {
                customURL = endpointOverride;
                m_Log.DebugFormat("Using service address override '{0}'",endpointOverride);
            }

            if (!string.IsNullOrEmpty(customURL))
            {
                result = customURL;
            }

            return result;
        }

        public PerfSVC Proxy { get { return m_APGServiceProxies[m_CurrentProxyIndex].Proxy; } }

        public PerfSVC AlternativeProxy
        {
            // Rotates to the next entry and resets it before returning it, so the caller gets a
            // fresh PerfSVC and the next CustomerProfile read logs in again.
            get { reInitialiseProxy();
                return Proxy; }
        }

        /// <summary>
        /// Static, so resets and profile reads are serialized across every APGSafeProxy instance.
        /// </summary>
        private static object s_APGServiceProxyLock = new object();

        internal CustomerProfile CustomerProfile
        {
            get
            {
                lock (s_APGServiceProxyLock)
                {
                    // The read may trigger a login with retries inside APGProxyData while this
                    // lock is held, so other callers wait through it.
                    return m_APGServiceProxies[m_CurrentProxyIndex].CustomerProfile;
                }
            }                
        }

        internal void ChangeProxy()
        {
            reInitialiseProxy();
        }

        private void reInitialiseProxy()
        {
            lock (s_APGServiceProxyLock)
            {
                // The prefix increment comes before the modulo: with three entries and index 2, ++
                // gives 3 and 3 % 3 = 0.
                m_CurrentProxyIndex = ++m_CurrentProxyIndex % m_APGServiceProxies.Count();
                m_Log.Debug("Re-creating 'APG Service Proxy' object");
                // Reset discards the cached login, so the next CustomerProfile read logs in on the
                // new proxy.
                m_APGServiceProxies[m_CurrentProxyIndex].Reset();
            }
        }
    }

    internal class APGProxyData
    {
        private PerfSVC m_APGProxy;
        private DateTime m_InitTime;
        /// <summary>
        /// The age limit for a cached login, compared against the time of the last Reset.
        /// </summary>
        private static readonly TimeSpan sr_LoginValidityTimeSpan = new TimeSpan(0, 25, 0);
        private CustomerProfile m_CustomerProfile;

        private readonly string m_UserAccount;
        private readonly string m_IntegratorLogin;
        private readonly string m_IntegratorPassword;

        private readonly string m_BindingAddress;

        /// <summary>
        /// An instance field, so each entry serializes only its own reset and login.
        /// </summary>
        private object s_APGServiceProxyLock = new object();
       
        public APGProxyData(string userAccount, string integratorLogin, string integratorPassword, string bindingAddress)
        {
            m_UserAccount = userAccount;
            m_IntegratorLogin = integratorLogin;
            m_IntegratorPassword = integratorPassword;
            m_BindingAddress = bindingAddress;

            // The proxy exists immediately after construction, but no login happens until
            // CustomerProfile is read.
            Reset();
        }

        public void Reset()
        {
            lock (s_APGServiceProxyLock)
            {
                // Creates a fresh PerfSVC bound to the stored address and clears the profile, so
                // the next read logs in.
                m_APGProxy = new PerfSVC { Url = m_BindingAddress };
                
                m_InitTime = DateTime.UtcNow;
                m_CustomerProfile = null;
                
            }
        }



        internal PerfSVC Proxy
        {
            get { return m_APGProxy; }
        }

        internal CustomerProfile CustomerProfile
        {
            get
            {
                int maxNumTries = 3;
                lock (s_APGServiceProxyLock)
                {
                    // Logs in when no profile is cached or more than 25 minutes have passed since
                    // the last Reset; otherwise the cached profile is returned.
                    if (m_CustomerProfile == null || DateTime.UtcNow - m_InitTime > sr_LoginValidityTimeSpan)
                    {
                        m_CustomerProfile = null;
                        Exception innerEx = null;
                        // Failed attempts 0, 1 and 2 sleep 0, 200 and 400 ms while the lock is
                        // held, adding up to 600 ms of waiting on top of the calls.
                        for (int idxTryLogin = 0; idxTryLogin < maxNumTries; idxTryLogin++)
                        {
                            try
                            {
                                m_CustomerProfile = m_APGProxy.LoginInt(m_UserAccount, m_IntegratorLogin, m_IntegratorPassword);
                                break;
                            }
                            catch (SoapException soapEx)
                            {
                                // A SOAP fault whose message contains this text is treated as
                                // rejected credentials and thrown at once, with no further
                                // retries.
                                if (soapEx.Message.Contains("Invalid CustomerUser_Name"))
                                {
                                    throw new ASRWAnalysisAuthentificationFailedException(m_UserAccount, m_IntegratorLogin, soapEx, this);
                                }
                                innerEx = soapEx;
                                System.Threading.Thread.Sleep(200 * idxTryLogin);
                            }
                            catch (Exception ex)
                            {
                                innerEx = ex;
                                System.Threading.Thread.Sleep(200 * idxTryLogin);
                                continue;
                            }
                        }

                        // After three failures the last exception becomes the inner exception. The
                        // profile stays null, so the next read tries again.
                        if (m_CustomerProfile == null)
                            throw new Exception("APG not responding timely", innerEx);
                    }
                    return m_CustomerProfile;
                }
            }
        }
    }
}
