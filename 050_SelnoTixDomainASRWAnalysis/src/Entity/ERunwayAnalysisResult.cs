/*
 * Holds a runway analysis job's result as a PDF report byte array and treats the presence of a
 * report as success.
 */
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Domain.ASRWAnalysis.Entity
{
    public class ERunwayAnalysisResult : ERunwayAnalysisResultBase
    {
        private byte[] m_RWAnalysisReport;

        public ERunwayAnalysisResult(IERunwayAnalysisJobSpecification rwAnalysisJob, byte[] rwAnalysisReport)
            : base(rwAnalysisJob)
        {
            m_RWAnalysisReport = rwAnalysisReport;
        }

        /// <summary>
        /// Leaves the report null so a derived class can supply it later through the protected
        /// setter.
        /// </summary>
        protected ERunwayAnalysisResult(IERunwayAnalysisJobSpecification job)
            : base(job)
        {
        }

        public override bool Succeeded
        {
            // Only a null report means failure; an empty non-null array still counts as success.
            get { return m_RWAnalysisReport != null; }
        }

        public override byte[] RWAnalysisPDFReport
        {
            get { return m_RWAnalysisReport; }
            protected set { m_RWAnalysisReport = value; }
        }
    }
}
