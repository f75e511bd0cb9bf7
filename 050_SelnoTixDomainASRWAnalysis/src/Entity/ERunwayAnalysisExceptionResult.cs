/*
 * Analysis result that records a failure: it keeps the exception that stopped an analysis, and
 * Succeeded always reports false.
 */
using System;
using System.Linq;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.ASRWAnalysis.Entity
{
    public class ERunwayAnalysisExceptionResult : ERunwayAnalysisResultBase
    {
        public ERunwayAnalysisExceptionResult(IERunwayAnalysisJobSpecification job, Exception ce)
            : base (job)
        {
            m_Exception = ce;
        }

        /// <summary>
        /// Builds the base from the request's first analysis job, so a request with no jobs makes
        /// First throw InvalidOperationException before the exception is stored.
        /// </summary>
        public ERunwayAnalysisExceptionResult(IERunwayAnalysisRequest job, Exception ce)
            : base(job.AnalysisJobs.First())
        {
            m_Request = job;
            m_Exception = ce;
        }

        public override bool Succeeded
        {
            get
            {
                return false;
            }
        }

        /// <summary>
        /// Gets the exception.
        /// </summary>
        /// <value>The exception.</value>
        public Exception Exception
        {
            get
            {
                return m_Exception;
            }
        }

        #region -------- Variables ---------------
        
        private IERunwayAnalysisRequest m_Request;
        private Exception m_Exception;

        #endregion
    }
}
