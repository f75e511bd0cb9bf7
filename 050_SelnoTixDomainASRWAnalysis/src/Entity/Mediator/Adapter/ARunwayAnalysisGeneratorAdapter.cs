/*
 * Abstract base for runway analysis generator adapters, giving subclasses a log and a license flag
 * field to back IsLicensedAccount and leaving report fetching to them.
 */
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using ASInterfaces.UserInterfaces;
using System;

namespace SelnoTix.Domain.ASRWAnalysis.Entity.Mediator.Adapter
{
    public abstract class ARunwayAnalysisGeneratorAdapter : IRunwayAnalysisGeneratorAdapter
    {
        protected ASLog m_Log;
        protected bool m_IsLicensedAccount;

        public abstract bool IsLicensedAccount { get; }

        public abstract byte[] FetchReport(IUser user, Guid gufi, RunwayAnalysisReportType reportType);
    }
}
