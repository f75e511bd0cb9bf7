/*
 * Per-user manager that offers runway analysis operations by forwarding them to a
 * provider-specific generator chosen from the current account's licenses. The generator property
 * builds that generator on first use for each account and caches it in a dictionary keyed by
 * account, under a lock. When both licenses are present the APG generator is preferred over the
 * GarneRix one. Most public members simply delegate to the resolved generator. The virtual
 * account, credential and user-account members let subclasses change what the generator is built
 * with.
 */
using System;
using System.Collections.Generic;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.ManagerRepository;
using SelnoTix.Domain.ASMediator.Managers;
using SelnoTix.Domain.ASRWAnalysis.Entity;
using SelnoTix.Domain.ASRWAnalysis.Entity.APG;
using SelnoTix.Domain.ASRWAnalysis.Entity.GarneRix;
using SelnoTix.Domain.ASRWAnalysis.Exceptions;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASAviationCodes.ICAO;
using ASConfiguration;
using ASInterfaces.ManagerInterfaces;
using ASInterfaces.UserInterfaces;
using PPSCodeVerify;
using Unity;

namespace SelnoTix.Domain.ASRWAnalysis.Manager
{
    public class MRWAnalysisManager : MBaseUserManager<string, ERunwayAnalysisRequest>, IMRWAnalysisManager
    {
        /// <summary>
        /// Needs a non-null owner with a user, which CreateManagerInstance checks before calling
        /// this.
        /// </summary>
        protected MRWAnalysisManager(IUserSpecificManagersRepository owner) : base(owner.User)
        {
            owner.RegisterManager(this);
            m_RunwayAnalysisGenerators = new Dictionary<IAccount, ERunwayAnalysisGenerator>();
        }

        /// <summary>
        /// Returns null instead of throwing when the owner or its user is missing, so callers must
        /// check the result.
        /// </summary>
        public static IMRWAnalysisManager CreateManagerInstance(IUserSpecificManagersRepository owner)
        {
            if (owner == null || owner.User == null)
            {
                return null;
            }

            return new MRWAnalysisManager(owner);
        }

        /// <summary>
        /// False when no generator could be built for the account, that is, when neither license is
        /// held.
        /// </summary>
        public bool IsAccountLicensedByProvider
        {
            get
            {
                if (generator == null)
                {
                    return false;
                }
                return generator.IsLicensedAccount;
            }
        }

        /// <summary>
        /// An empty string stands for no provider, when no generator exists.
        /// </summary>
        public string GetProviderType
        {
            get
            {
                if (generator == null)
                {
                    return "";
                }
                return generator.ProviderType;
            }
        }

        internal ERunwayAnalysisGenerator Generator
        {
            get
            {
                return generator;
            }
        }

        public IEnumerable<IEAircraft> RegisteredAircrafts
        {
            get
            {
                return generator.RegisteredAircrafts;
            }
        }

        /// <summary>
        /// Unlike the two properties above, this and the other forwarding members use generator
        /// without a null check, so with no licensed provider they throw NullReferenceException.
        /// </summary>
        public bool IsRegistered(IEAircraft aircraft)
        {
            return generator.IsRegistered(aircraft.TailNumber);
        }

        /// <summary>
        /// Turns any exception from the lookup, a missing generator or a null aircraft included,
        /// into a false return with bRetVal set to false.
        /// </summary>
        public bool TryGetIsRegistered(IEAircraft a, out bool bRetVal)
        {
            try
            {
                bRetVal = IsRegistered(a);
                return true;
            }
            catch
            {
                bRetVal = false;
                return false;
            }
        }

        public IELandingportList GetLandingPorts(IAirport airport, bool bIncludeTakeoff, bool bIncludeLanding)
        {
            return generator.GetRunways(airport.Identifier, bIncludeTakeoff, bIncludeLanding, false);
        }

        public IELandingportList GetLandingPorts(ICAOAirport airportCode, bool bIncludeTakeoff, bool bIncludeLanding)
        {
            return generator.GetRunways(airportCode.Code, bIncludeTakeoff, bIncludeLanding, false);
        }

        /// <summary>
        /// A null airport returns false before the generator is consulted.
        /// </summary>
        public bool IsAirportAvailable(IAirport airport)
        {
            if (airport == null)
            {
                return false;
            }
            return generator.IsAirportAvailable(airport.Identifier);
        }

        public virtual bool TryGetCurrentConditions(IAirport airport, out IEAirportMetCondition conditions)
        {
            return generator.TryGetCurrentConditions(airport, out conditions);
        }

        public IERunwayAnalysisResult GenerateRunwayAnalysis(IERunwayAnalysisRequest request)
        {
            return generator.GenerateRunwayAnalysis(request);
        }
        public IERWAResult CalculateRunwayAnalysis(IERWARequest request)
        {
            return generator.CalculateRunwayAnalysis(request);
        }

        public IERWAResult CalculateTLRRunwayAnalysis(IERWARequest request)
        {
            return generator.CalculateTLRRunwayAnalysis(request);
        }
        public IERWAResult GetReport(IERWARequest request)
        {
            return generator.GetReport(request);
        }
        
        /// <summary>
        /// Reads account once into tAccount so the lookup, the insert and the fetch all use the
        /// same key, even if the user's current account changes meanwhile. When neither license
        /// applies nothing is cached, so each later read checks licensing again and returns null
        /// again. Cached generators stay for the life of this manager.
        /// </summary>
        protected ERunwayAnalysisGenerator generator
        {
            get
            {
                var tAccount = account;
                lock (m_GeneratorLock)
                {
                    if (!m_RunwayAnalysisGenerators.ContainsKey(tAccount))
                    {
                        ERunwayAnalysisGenerator tGenerator = null; 
                        // APG is checked first, so an account licensed for both always gets the
                        // APG generator.
                        if (IsAPGLicensed(User))
                        {
                            tGenerator = new EAPGRunwayAnalysisGenerator(rwaUserAccount, getIntegratorLogin(), getIntegratorPassword(), User);
                        }
                        else if(IsGarneRixLicensed(User))
                        {
                            tGenerator = new EGarneRixRunwayAnalysisGenerator(rwaUserAccount, getIntegratorLogin(), getIntegratorPassword(), User);
                        }

                        if ((tGenerator != null) && !m_RunwayAnalysisGenerators.ContainsKey(tAccount)) {
                            m_RunwayAnalysisGenerators.Add(tAccount, tGenerator);
                        }
                    }

                    if (m_RunwayAnalysisGenerators.ContainsKey(tAccount))
                    {
                        return m_RunwayAnalysisGenerators[tAccount];
                    }
                }

                return null;
            }
        }

        /// <summary>
        /// Same rule as MRWAManager.IsAPGLicensed: a null user or account counts as unlicensed.
        /// </summary>
        private bool IsAPGLicensed(IUser user)
        {
            if (user == null || user.CurrentAccount == null)
            {
                return false;
            }
            var verify = new Verify(user.CurrentAccount.Name);
            return verify.APGRunwayAnalysis;
        }

        private bool IsGarneRixLicensed(IUser user)
        {
            if (user == null || user.CurrentAccount == null)
            {
                return false;
            }
            var verify = new Verify(user.CurrentAccount.Name);
            return verify.GarneRixRunwayAnalysis;
        }

        protected virtual string rwaUserAccount
        {
            // Prefixes the account's ICAO id with "PPS", so an ICAO_ID of "ABCD" yields "PPSABCD";
            // each new generator receives this as its user account.
            get { return ("PPS" + account.ICAO_ID); }
        }

        /// <summary>
        /// The integrator credentials come from application-wide settings, so every account's
        /// generator shares them unless a subclass overrides these members.
        /// </summary>
        protected virtual string getIntegratorLogin()
        {
            return (EApplication.GenericInstance.ApplicationSettings.RunwayAnalysisIntegratorLogin);
        }

        protected virtual string getIntegratorPassword()
        {
            return (EApplication.GenericInstance.ApplicationSettings.RunwayAnalysisIntegratorPassword);
        }

        protected virtual IAccount account
        {
            get { return (User.CurrentAccount); }
        }

        public byte[] FetchReport(IUser user, Guid gufi, RunwayAnalysisReportType reportType)
        {
            return generator.FetchReport(user, gufi, reportType);
        }

        #region -------- Variables -------
        /// <summary>
        /// One generator per account, matched by IAccount's own equality and guarded by
        /// m_GeneratorLock.
        /// </summary>
        private Dictionary<IAccount, ERunwayAnalysisGenerator> m_RunwayAnalysisGenerators;
        #endregion

        #region -------- Locks -----------
        private object m_GeneratorLock = new object();
        #endregion
    }
}
