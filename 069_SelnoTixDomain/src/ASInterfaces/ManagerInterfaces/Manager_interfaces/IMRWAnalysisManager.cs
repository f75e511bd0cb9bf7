/*
 * Declares a per-user runway analysis manager. It reports which aircraft are registered and
 * whether the account is licensed by a provider, and lists landing ports for an airport. It runs
 * several kinds of analysis from request objects and fetches a stored report as bytes, given a
 * user, a Guid and a report type.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using ASInterfaces.ManagerInterfaces;
using ASInterfaces.UserInterfaces;
using System;
using System.Collections.Generic;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASAviationCodes.ICAO;


namespace SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces
{
    public interface IMRWAnalysisManager : IUserSpecificManager
    {
        IEnumerable<IEAircraft> RegisteredAircrafts { get; }
        bool IsAccountLicensedByProvider { get; }
        string GetProviderType { get; }
        bool IsRegistered(SelnoTix.Domain.ASInterfaces.EntityInterfaces.IEAircraft aircraft);
        /// <summary>
        /// Gives its answer through bRetVal next to its own bool result, unlike IsRegistered, which
        /// returns the answer directly.
        /// </summary>
        bool TryGetIsRegistered(IEAircraft a, out bool bRetVal);
        IELandingportList GetLandingPorts(IAirport airport, bool bIncludeTakeoff, bool bIncludeLanding);
        /// <summary>
        /// Overload that takes an ICAO airport code instead of an airport object. The two flags
        /// choose whether take-off and landing ports are included.
        /// </summary>
        IELandingportList GetLandingPorts(SelnoTix.Utility.ASAviationCodes.ICAO.ICAOAirport airportCode, bool bIncludeTakeoff, bool bIncludeLanding);

        IERunwayAnalysisResult GenerateRunwayAnalysis(IERunwayAnalysisRequest request);

        IERWAResult CalculateRunwayAnalysis(IERWARequest request);
        bool IsAirportAvailable(IAirport _airport);
        /// <summary>
        /// Returns conditions through the out parameter next to a bool result.
        /// </summary>
        bool TryGetCurrentConditions(IAirport airport, out IEAirportMetCondition conditions);

        IERWAResult CalculateTLRRunwayAnalysis(IERWARequest request);
        IERWAResult GetReport( IERWARequest request);
        byte[] FetchReport(IUser user, Guid gufi, RunwayAnalysisReportType reportType);
    }
}
