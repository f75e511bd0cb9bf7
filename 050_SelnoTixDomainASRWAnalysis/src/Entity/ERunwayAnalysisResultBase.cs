/*
 * Abstract base for runway analysis results. It takes the airport, aircraft and phase from the job
 * specification and leaves success and the report to derived classes.
 */
using SelnoTix.NavigationDatabase;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASAviationCodes;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Domain.ASRWAnalysis.Entity
{
    public abstract class ERunwayAnalysisResultBase : ERunwayAnalysisBase, IERunwayAnalysisResult
    {
        private IERunwayAnalysisJobSpecification m_Job;

        /// <summary>
        /// job must be non-null, because its Airport, Aircraft and FlightPhase are read in the
        /// base-constructor call.
        /// </summary>
        public ERunwayAnalysisResultBase(IERunwayAnalysisJobSpecification job)
            : base(job.Airport, job.Aircraft, job.FlightPhase)
        {
            m_Job = job;
        }

        public abstract bool Succeeded { get; }

        /// <summary>
        /// Null here: a result without a report, such as a failed analysis.
        /// </summary>
        public virtual byte[] RWAnalysisPDFReport { get; protected set; }
    }
}
