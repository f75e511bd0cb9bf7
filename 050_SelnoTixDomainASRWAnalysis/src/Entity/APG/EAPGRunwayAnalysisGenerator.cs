/*
 * Provides the APG runway analysis generator. The constructor builds an APG adapter for the user,
 * and the license check and report fetching go through that adapter. Airport availability comes
 * from the airport manager's ICAO lookup, and every tail number counts as registered. The analysis
 * and report-calculation entry points throw NotSupportedException, so with this provider reports
 * are obtained only through FetchReport.
 */
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASRWAnalysis.Exceptions;
using SelnoTix.Domain.ASRWAnalysis.Entity.Aircraft_Extension;
using SelnoTix.Domain.ASRWAnalysis.Entity.Mediator.Adapter;
using ASInterfaces.UserInterfaces;
using System;

namespace SelnoTix.Domain.ASRWAnalysis.Entity.APG
{
    public class EAPGRunwayAnalysisGenerator : ERunwayAnalysisGenerator
    {
        public EAPGRunwayAnalysisGenerator(string userAccount, string integratorLogin, string integratorPassword, IUser user)
            : base(userAccount, integratorLogin, integratorPassword, user)
        {
            // The adapter's constructor asks the data service whether the user has an active
            // integration and caches the answer, so the license state is fixed once here for this
            // generator's lifetime.
            m_RWAnalysisAdapter = new AAPGRunwayAnalysisGeneratorAdapter(m_User);
        }

        internal override bool IsLicensedAccount
        {
            get
            {
                try
                {
                    // Any failure reports the account as unlicensed instead of propagating: an
                    // authentication failure also sets m_AuthentificationFailed, and any other
                    // exception is logged as critical.
                    return m_RWAnalysisAdapter.IsLicensedAccount;
                }
                catch (ASRWAnalysisAuthentificationFailedException)
                {
                    m_AuthentificationFailed = true;
                    return false;
                }
                catch (Exception e)
                {
                    s_Log.CriticalError("Error while checking APG license", e);
                    return false;
                }
            }
        }

        internal override bool IsRegistered(string tailNumber)
        {
            lock (syncLock)
            {
                //APG does not care if an aircraft is not found so just return true
                return true;
                
            }
        }

        internal override bool IsAirportAvailable(string icaoCode)
        {
            // Blank or whitespace codes return false without a lookup.
            if (string.IsNullOrWhiteSpace(icaoCode))
            {
                return false;
            }

            // An airport counts as available exactly when the ICAO lookup returns a non-null
            // airport; no further check is made on it.
            NavigationDatabase.Interfaces.IAirport airport = m_AirportManagerInstance.GetAirportByICAO(icaoCode);

            if (airport == null)
            {
                return false;
            }

            return true;
        }

        public override IERunwayAnalysisResult GenerateRunwayAnalysis(IERunwayAnalysisRequest request)
        {
            throw new NotSupportedException();
        }

        public override IERWAResult CalculateRunwayAnalysis(IERWARequest request)
        {
            throw new NotSupportedException();
        }

        public override string ProviderType
        {
            get { return "APG"; }
        }

        public override IERWAResult CalculateTLRRunwayAnalysis(IERWARequest request)
        {
            throw new NotSupportedException();
        }

        public override IERWAResult GetReport(IERWARequest request)
        {
            throw new NotSupportedException();
        }

        public override byte[] FetchReport(IUser user, Guid gufi, RunwayAnalysisReportType reportType)
        {
            // The adapter resolves the runway analysis data service and asks it for the flight
            // report matching this user, gufi and report type.
            return m_RWAnalysisAdapter.FetchReport(user, gufi, reportType);
        }

    }
}
