using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using ASInterfaces.UserInterfaces;
using System;

namespace SelnoTix.Domain.ASRWAnalysis.Entity.Mediator.Adapter
{
    /// <summary>
    /// What a generator asks of its provider's adapter: the account's licence and its stored reports.
    /// </summary>
    public interface IRunwayAnalysisGeneratorAdapter
    {
        bool IsLicensedAccount { get; }

        byte[] FetchReport(IUser user, Guid gufi, RunwayAnalysisReportType reportType);
    }
}
