/*
 * Asks the runway analysis client whether the user's account has an active integration, and
 * fetches a flight's report as bytes. Both calls build the same request from the user, a flight
 * Guid and a report type.
 */
using System;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Foundation.ASWebServices.Interfaces;
using SelnoTix.Foundation.ASWebServices.RunwayAnalysisDataServiceReference;

namespace SelnoTix.Foundation.ASWebServices.Services
{
    public class RunwayAnalysisDataService : WebServiceClientOwner<RunwayAnalysisDataClient>, IRunwayAnalysisDataService
    {
        public RunwayAnalysisDataService(RunwayAnalysisDataClient client) : base(client)
        {
        }

        public bool HasActiveIntegration(IUser user)
        {
            // The integration check does not concern one flight, so it sends Guid.Empty and the
            // None report type.
            return Client.HasActiveIntegration(CreateRequest(user, Guid.Empty, RunwayAnalysisReportType.None));
        }

        public byte[] GetFlightReport(IUser user, Guid gufi, RunwayAnalysisReportType reportType)
        {
            return Client.GetFlightReport(CreateRequest(user, gufi, reportType));
        }

        private static RunwayAnalysisDataRequest CreateRequest(IUser user, Guid gufi, RunwayAnalysisReportType reportType)
        {
            // The report type is sent as its enum name, so renaming a RunwayAnalysisReportType
            // member changes the text sent. A null user or account gives null credentials instead
            // of an exception.
            return new RunwayAnalysisDataRequest
            {
                CustomerName = user?.CurrentAccount?.Name,
                UserName = user?.UserNameString,
                Password = user?.Password,
                Gufi = gufi,
                ReportType = reportType.ToString()
            };
        }
    }
}
