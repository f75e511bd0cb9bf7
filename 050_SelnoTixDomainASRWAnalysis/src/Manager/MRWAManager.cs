/*
 * Process-wide entry point for runway analysis calculations and license checks. A lazily created
 * singleton owns one MRWAWebServiceAdapter, and each calculation or report method hands its
 * request straight to it and returns the adapter's result. License queries build a Verify object
 * from the current account's name on every call. GetFQDN works out this machine's fully qualified
 * name once and caches it in a static field.
 */
using System;
using System.Net;
using System.Net.NetworkInformation;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASRWAnalysis.Adapter;
using SelnoTix.Utility.ASErrorHandling;
using ASInterfaces.UserInterfaces;
using PPSCodeVerify;

namespace SelnoTix.Domain.ASRWAnalysis.Manager
{
    public class MRWAManager
    {
        #region ---Construcotor---
        /// <summary>
        /// Private, so the only instance comes from Instance.
        /// </summary>
        private MRWAManager()
        {
            adapter = new MRWAWebServiceAdapter();
        }
        #endregion
        
        #region ---Variables---
        private readonly MRWAAdapter adapter;
        #endregion
        
        #region ---Public Methods---
        public IERWAResult CalculateRunwayAnalysis(IERWARequest request)
        {
            return adapter.CalculateRunwayAnalysis(request);
        }

        public IERWAResult CalculateLandingRunwayAnalysis(IERWARequest request)
        {
            return adapter.CalculateLandingRunwayAnalysis(request);
        }

        public IERWAResult CalculateTakeoffRunwayAnalysis(IERWARequest request)
        {
            return adapter.CalculateTakeoffRunwayAnalysis(request);
        }

        public IERWAResult CalculateTLRRunwayAnalysis(IERWARequest request)
        {
            return adapter.CalculateTLRRunwayAnalysis(request);
        }

        public IERWAResult GetReport(IERWARequest request)
        {
            return adapter.GetReport(request);
        }

        /// <summary>
        /// True when the account holds either provider license; a null user, or one with no current
        /// account, counts as unlicensed.
        /// </summary>
        public bool IsLicensed(IUser user)
        {
            if (user == null || user.CurrentAccount == null)
            {
                return false;
            }
            var verify = new Verify(user.CurrentAccount.Name);
            return (verify.GarneRixRunwayAnalysis || verify.APGRunwayAnalysis);
        }

        public bool IsAPGLicensed(IUser user)
        {
            if (user == null || user.CurrentAccount == null)
            {
                return false;
            }
            var verify = new Verify(user.CurrentAccount.Name);
            return verify.APGRunwayAnalysis;
        }

        public bool IsGarneRixLicensed(IUser user)
        {
            if (user == null || user.CurrentAccount == null)
            {
                return false;
            }
            var verify = new Verify(user.CurrentAccount.Name);
            return verify.GarneRixRunwayAnalysis;
        }

        public string GetGarneRixProviderTypeName()
        {
            return "GarneRix";
        }

        public string GetAeroTestDataProviderTypeName()
        {
            return "GarneRixTest";
        }

        public string GetAPGDataProviderTypeName()
        {
            return "APG";
        }

        /// <summary>
        /// Double-checked caching: the unlocked check serves the usual cached case, and the second
        /// check inside the lock keeps two threads that both missed from computing the name twice.
        /// </summary>
        public static string GetFQDN()
        {
            if (!string.IsNullOrEmpty(fqdn))
            {
                return fqdn;
            }
            lock (fqdnLock)
            {
                if (!string.IsNullOrEmpty(fqdn))
                {
                    return fqdn;
                }
                var domainName = IPGlobalProperties.GetIPGlobalProperties().DomainName;
                var hostName = Dns.GetHostName();
                // Appends the domain only when the host name lacks it, so host "node1" with domain
                // "corp.local" becomes "node1.corp.local". An empty domain name is contained in
                // every string, so the host name is then kept as it is.
                if (!hostName.Contains(domainName))
                {
                    hostName = hostName + "." + domainName;
                }
                fqdn = hostName;
                return fqdn;
            }

        }
        #endregion

        #region ---Static Singleton---
        /// <summary>
        /// Lazy's default thread-safe mode runs the private constructor once, on the first read of
        /// Instance.
        /// </summary>
        private static readonly Lazy<MRWAManager> instance = new Lazy<MRWAManager>(() => { return new MRWAManager(); });

        public static MRWAManager Instance
        {
            get
            {
                return instance.Value;
            }
        }
        #endregion

        #region ---Static Variables---
        private static readonly object fqdnLock = new object();
        private static string fqdn;
        #endregion
    }
}
