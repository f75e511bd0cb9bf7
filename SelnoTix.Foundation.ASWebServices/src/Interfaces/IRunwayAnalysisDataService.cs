/*
 * Declares the runway-analysis client and its factory. The client tells whether a user has an
 * active integration and returns a report's bytes for a flight's gufi and report type.
 */
using System;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Foundation.ASWebServices.Interfaces
{
    /// <summary>
    /// APG's runway-analysis data, asked for under the user's account.
    /// </summary>
    public interface IRunwayAnalysisDataService : IDisposable
    {
        bool HasActiveIntegration(IUser user);

        byte[] GetFlightReport(IUser user, Guid gufi, RunwayAnalysisReportType reportType);
    }

    public interface IRunwayAnalysisDataServiceFactory
    {
        IRunwayAnalysisDataService GetRunwayAnalysisDataService();
    }
}
