/*
 * Runway-analysis generator for the "GarneRix" provider, built on ERunwayAnalysisGenerator with
 * the base's account, integrator credentials and user. CalculateRunwayAnalysis routes a request by
 * FlightPhases to the takeoff or landing path. Those paths, the TLR path and GetReport each check
 * the general licence, the request, its FlightSpec and the airport they need, then require the
 * GarneRix licence before delegating to the shared MRWAManager instance. Every failed check
 * returns null rather than throwing, and the older request and report calls throw
 * NotSupportedException.
 */
using System;

using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASRWAnalysis.Adapter;
using SelnoTix.Domain.ASRWAnalysis.Exceptions;

using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.ASRWAnalysis.Manager;

namespace SelnoTix.Domain.ASRWAnalysis.Entity.GarneRix
{
    public class EGarneRixRunwayAnalysisGenerator : ERunwayAnalysisGenerator
    {
        public EGarneRixRunwayAnalysisGenerator(string userAccount, string integratorLogin, string integratorPassword, IUser user)
            : base(userAccount, integratorLogin, integratorPassword, user)
        {
        }

        internal override bool IsLicensedAccount
        {
            get
            {
                // Answers true; the catch branches turn an authentication exception into the
                // m_AuthentificationFailed flag plus false, and any other exception into a logged
                // false.
                try
                {
                    return true;
                }
                catch (ASRWAnalysisAuthentificationFailedException)
                {
                    m_AuthentificationFailed = true;
                    return false;
                }
                catch (Exception e)
                {
                    s_Log.CriticalError("Error while checking GarneRix license", e);
                    return false;
                }
            }
        }

        internal override bool IsRegistered(string tailNumber)
        {
            // Accepts any tail number, null or empty included, while holding syncLock.
            lock (syncLock)
            {   
                return true;
            }
        }

        /// <summary>
        /// TakeoffLanding takes the takeoff path only. Any phase not matched gives a failed result with empty
        /// ErrorText rather than null.
        /// </summary>
        public override IERWAResult CalculateRunwayAnalysis(IERWARequest request)
        {
            try
            {
                // A null request throws here, before the paths' own null checks can run.
                if (request.FlightPhases == RunwayAnalysisFlightPhase.Takeoff || request.FlightPhases == RunwayAnalysisFlightPhase.TakeoffLanding)
                {
                    return CalculateTakeoffRunwayAnalysis(request);
                }
                else if (request.FlightPhases == RunwayAnalysisFlightPhase.Landing)
                {
                    return CalculateLandingRunwayAnalysis(request);
                }
            }
            catch(Exception)
            {
                // A bare rethrow keeps the original exception and its stack trace for the caller.
                throw;
            }
            // A matched path returns its own value, which can be null, so callers must handle both
            // null and this unsuccessful result.
            return new ERWAResult() { ErrorText = "" };
        }

        public override string ProviderType
        {
            get { return "GarneRix"; }
        }

        /// <summary>
        /// The older request and the stored reports are APG's (EAPGRunwayAnalysisGenerator); GarneRix's
        /// analyses go through IERWARequest.
        /// </summary>
        public override IERunwayAnalysisResult GenerateRunwayAnalysis(IERunwayAnalysisRequest request)
        {
            throw new NotSupportedException();
        }

        public override byte[] FetchReport(IUser user, Guid gufi, RunwayAnalysisReportType reportType)
        {
            throw new NotSupportedException();
        }

        // Check for the existence of the airport

        internal override bool IsAirportAvailable(string icaoCode)
        {
            // Null, empty or whitespace codes are rejected before the airport manager is queried.
            if (string.IsNullOrWhiteSpace(icaoCode))
            {
                return false;
            }

            // Unknown codes return false; this lookup sits outside the try below, so an exception
            // from it reaches the caller.
            if (m_AirportManagerInstance.GetAirportByICAO(icaoCode) == null)
            {
                return false;
            }

            try
            {
                s_Log.Debug("IsAirportAvailable");
                return true;
            }
            catch (Exception e)
            {
                s_Log.CriticalError("IsAirportAvailable", e);
            }
            return false;
        }

        private IERWAResult CalculateTakeoffRunwayAnalysis(IERWARequest request)
        {
            // The checks run in a fixed order (general licence, request, FlightSpec, departure
            // airport), and the first one that fails logs at debug level and returns null.
            if (!MRWAManager.Instance.IsLicensed(m_User))
            {
                s_Log.Debug("No runway analysis license is present, skipping calculations.");
                return null;
            }
            if (request == null)
            {
                s_Log.Debug("request is null, skipping calculations");
                return null;
            }
            if (request.FlightSpec == null)
            {
                s_Log.Debug("FlightSpec is null, skipping calculations");
                return null;
            }

            // Takeoff needs only the departure airport; the destination may be null here.
            if (request.FlightSpec.DepartureAirport == null)
            {
                s_Log.Debug("DepartureAirport is null, skipping calculations");
                return null;
            }

            // Needs both the general runway-analysis licence and the GarneRix licence.
            if (MRWAManager.Instance.IsGarneRixLicensed(m_User))
            {
                s_Log.Debug("GarneRix runway analysis license is present, request calculation.");
                return MRWAManager.Instance.CalculateTakeoffRunwayAnalysis(request);
            }

            // Reached when the general licence is present but the GarneRix one is not; null again,
            // with nothing logged.
            return null;
        }

        private IERWAResult CalculateLandingRunwayAnalysis(IERWARequest request)
        {
            // Mirrors the takeoff path but requires FlightSpec.DestinationAirport instead of the
            // departure airport.
            if (!MRWAManager.Instance.IsLicensed(m_User))
            {
                s_Log.Debug("No runway analysis license is present, skipping calculations.");
                return null;
            }
            if (request == null)
            {
                s_Log.Debug("request is null, skipping calculations");
                return null;
            }
            if (request.FlightSpec == null)
            {
                s_Log.Debug("FlightSpec is null, skipping calculations");
                return null;
            }

            if (request.FlightSpec.DestinationAirport == null)
            {
                s_Log.Debug("DestinationAirport is null, skipping calculations");
                return null;
            }

            if (MRWAManager.Instance.IsGarneRixLicensed(m_User))
            {
                s_Log.Debug("GarneRix runway analysis license is present, request calculation.");
                return MRWAManager.Instance.CalculateLandingRunwayAnalysis(request);
            }

            return null;
        }

        public override IERWAResult CalculateTLRRunwayAnalysis(IERWARequest request)
        {
            // Same checks as the landing path, destination airport included, before delegating to
            // MRWAManager.CalculateTLRRunwayAnalysis.
            if (!MRWAManager.Instance.IsLicensed(m_User))
            {
                s_Log.Debug("No runway analysis license is present, skipping calculations.");
                return null;
            }
            if (request == null)
            {
                s_Log.Debug("request is null, skipping calculations");
                return null;
            }
            if (request.FlightSpec == null)
            {
                s_Log.Debug("FlightSpec is null, skipping calculations");
                return null;
            }

            if (request.FlightSpec.DestinationAirport == null)
            {
                s_Log.Debug("DestinationAirport is null, skipping calculations");
                return null;
            }

            if (MRWAManager.Instance.IsGarneRixLicensed(m_User))
            {
                s_Log.Debug("GarneRix runway analysis license is present, request calculation.");
                return MRWAManager.Instance.CalculateTLRRunwayAnalysis(request);
            }

            return null;
        }

        public override IERWAResult GetReport(IERWARequest request)
        {
            // Uses the same licence and destination checks as the calculations, so a flight with
            // no destination airport gets null even when both licences are present.
            if (!MRWAManager.Instance.IsLicensed(m_User))
            {
                s_Log.Debug("No runway analysis license is present, skipping calculations.");
                return null;
            }
            if (request == null)
            {
                s_Log.Debug("request is null, skipping calculations");
                return null;
            }
            if (request.FlightSpec == null)
            {
                s_Log.Debug("FlightSpec is null, skipping calculations");
                return null;
            }

            if (request.FlightSpec.DestinationAirport == null)
            {
                s_Log.Debug("DestinationAirport is null, skipping calculations");
                return null;
            }

            if (MRWAManager.Instance.IsGarneRixLicensed(m_User))
            {
                s_Log.Debug("GarneRix runway analysis license is present, request calculation.");
                return MRWAManager.Instance.GetReport(request);
            }

            return null;
        }
    }
}
