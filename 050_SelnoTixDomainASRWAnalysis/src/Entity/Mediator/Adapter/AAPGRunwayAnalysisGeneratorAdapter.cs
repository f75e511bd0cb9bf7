/*
 * Adapts the runway analysis data web service for the APG generator. Each call resolves
 * IRunwayAnalysisDataServiceFactory from the web service factory container and asks it for the
 * service. The constructor checks once whether the user has an active integration and caches the
 * answer as the license flag, and report fetches are forwarded to the service.
 */
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Foundation.ASWebServices.Interfaces;
using SelnoTix.Utility.ASErrorHandling;

using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using ASInterfaces.UserInterfaces;
using System;
using Unity;
using WebServiceFactory = SelnoTix.Foundation.ASWebServices.WebServiceFactory;

namespace SelnoTix.Domain.ASRWAnalysis.Entity.Mediator.Adapter
{
    internal class AAPGRunwayAnalysisGeneratorAdapter : ARunwayAnalysisGeneratorAdapter
    {
        public AAPGRunwayAnalysisGeneratorAdapter(IUser user)
        {
            m_Log = ASLogManager.Instance.GetLogger(typeof(AAPGRunwayAnalysisGeneratorAdapter));
            // Computed only here, so later changes to the user's integration do not reach
            // IsLicensedAccount, and a service exception escapes the constructor.
            m_IsLicensedAccount = HasActiveIntegration(user);
        }

        public override byte[] FetchReport(IUser user, Guid gufi, RunwayAnalysisReportType reportType)
        {
            return WebServiceFactory.WebServiceFactoryContainer.WebServiceFactories.Resolve<IRunwayAnalysisDataServiceFactory>().GetRunwayAnalysisDataService().GetFlightReport(user, gufi, reportType);
        }

        public override bool IsLicensedAccount
        {
            get { return m_IsLicensedAccount; }
        }

        private bool HasActiveIntegration(IUser user)
        {
            return WebServiceFactory.WebServiceFactoryContainer.WebServiceFactories.Resolve<IRunwayAnalysisDataServiceFactory>().GetRunwayAnalysisDataService().HasActiveIntegration(user);
        }
    }
}
