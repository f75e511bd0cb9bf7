/*
 * Abstract base for runway analysis providers. The constructor stores the user account, integrator
 * credentials and user instance, then resolves an aircraft manager for that user and an airport
 * manager for the current UTC time. Subclasses decide airport availability, licensing and tail
 * registration, and carry out the analysis requests, report retrieval and provider naming.
 * GetRunways and TryGetCurrentConditions are concrete here, and their fixed results are not taken
 * from the instance state.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASRWAnalysis.Entity.Mediator.Adapter;
using SelnoTix.Domain.Airport;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASAviationCodes;
using SelnoTix.Utility.ASErrorHandling;
using ASInterfaces.ManagerInterfaces;
using ASInterfaces.UserInterfaces;
using System;
using System.Collections.Generic;

namespace SelnoTix.Domain.ASRWAnalysis.Entity
{
    public abstract class ERunwayAnalysisGenerator
    {
        /// <summary>
        /// Internal lock object, shared with code in the same assembly that needs to serialize work
        /// on one generator instance.
        /// </summary>
        internal object syncLock = new object();
        protected static ASLog s_Log = ASLogManager.Instance.GetLogger(typeof(ERunwayAnalysisGenerator));
        protected ARunwayAnalysisGeneratorAdapter m_RWAnalysisAdapter;
        private IMAircraftManager m_AircraftManager;
        protected IUser m_User;
        protected string m_UserAccount;
        protected string m_IntegratorLogin;
        protected string m_IntegratorPassword;
        /// <summary>
        /// Protected flag that subclasses can read or set; the base class only declares it.
        /// </summary>
        protected bool m_AuthentificationFailed;
        protected AirportManager m_AirportManagerInstance;
        internal abstract bool IsAirportAvailable(string icaoCode);

        protected ERunwayAnalysisGenerator(string userAccount, string integratorLogin, string integratorPassword, IUser userInstance)
        {
            m_UserAccount = userAccount;
            m_IntegratorLogin = integratorLogin;
            m_IntegratorPassword = integratorPassword;
            m_User = userInstance;
            // The aircraft manager is resolved once through the application configuration for the
            // given user, so a generator stays tied to the user it was built for.
            m_AircraftManager = ASConfiguration.EApplication.UserInstance(userInstance).AircraftManager;
            // The airport manager is requested for the moment of construction, so a long-lived
            // generator keeps the airport data time that was current when it was created.
            m_AirportManagerInstance = AirportManager.GetInstance(DateTime.UtcNow, m_User);
        }

        public IEnumerable<IEAircraft> RegisteredAircrafts { get; }

        public IELandingportList GetRunways(string icaoCode, bool bIncludeTakeoff, bool bIncludeLanding, bool bClearCache = false)
        {
            return null;
        }

        internal bool TryGetCurrentConditions(IAirport airport, out IEAirportMetCondition conditions)
        {
            // The out parameter must be assigned on every path, so it is set to null before the
            // method returns false.
            conditions = null;

            return false;
        }

        internal abstract bool IsLicensedAccount { get; }
        internal abstract bool IsRegistered(string tailNumber);
        public abstract IERunwayAnalysisResult GenerateRunwayAnalysis(IERunwayAnalysisRequest request);
        public abstract IERWAResult CalculateRunwayAnalysis(IERWARequest request);
        public abstract IERWAResult CalculateTLRRunwayAnalysis(IERWARequest request);
        public abstract IERWAResult GetReport(IERWARequest request);
        public abstract byte[] FetchReport(IUser user, Guid gufi, RunwayAnalysisReportType reportType);
        public abstract string ProviderType { get; }

    }
}
