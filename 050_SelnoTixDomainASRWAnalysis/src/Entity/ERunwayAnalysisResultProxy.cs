/*
 * Runs an APG takeoff and landing analysis for all runways on a background thread and exposes it
 * as a result whose report appears when the call finishes. The full constructor stores the service
 * inputs, sets m_IsCalculating and starts fetchResult. Succeeded and RWAnalysisPDFReport block on
 * that thread while it runs, then read the stored report. Any failure in the call leaves the
 * report null, which reads as failure.
 */
using SelnoTix.NavigationDatabase;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Domain.ASRWAnalysis.APGServiceProxy;
using SelnoTix.Domain.ASRWAnalysis.Entity.Aircraft_Extension;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using AASUnits = SelnoTix.Utility.ASUnits;
using System;
using SelnoTix.Utility.ASAviationCodes;
using System.Linq;
using SelnoTix.Utility.ASErrorHandling;
using System.Threading;

namespace SelnoTix.Domain.ASRWAnalysis.Entity
{
    public class ERunwayAnalysisResultProxy : ERunwayAnalysisResult
    {
        private IERunwayAnalysisJobSpecification m_RWAnalysisJob;
        private CustomerProfile m_CustomerProfile;
        private string m_JobId;
        private PerfTail m_Tail;
        private Airfield m_AirField;
        private string m_FlightPhase;
        /// <summary>
        /// volatile so getters on other threads see the worker's final false.
        /// </summary>
        private volatile bool m_IsCalculating;
        private PerfSVC m_APGServiceProxy;
        private Thread m_WorkerThread;

        /// <summary>
        /// Starts no worker and stores no inputs, so m_IsCalculating stays false and the getters
        /// return the base report, null unless set, without waiting.
        /// </summary>
        public ERunwayAnalysisResultProxy(IERunwayAnalysisJobSpecification job)
            : base(job)
        {
        }

        public ERunwayAnalysisResultProxy
                  ( IERunwayAnalysisJobSpecification rwAnalysisJob
                  , PerfSVC serviceProxy
                  , CustomerProfile m_CustomerProfile
                  , string jobId
                  , PerfTail tail
                  , Airfield airField
                  , string phase
                  ) : base(rwAnalysisJob)
        {
            m_RWAnalysisJob = rwAnalysisJob;
            this.m_CustomerProfile = m_CustomerProfile;
            m_JobId = jobId;
            m_Tail = tail;
            m_AirField = airField;
            m_FlightPhase = phase;
            m_APGServiceProxy = serviceProxy;

            // The flag is set before Start so a getter called right after construction sees true
            // and joins instead of reading a report not yet fetched.
            m_IsCalculating = true;
            m_WorkerThread = new Thread(fetchResult);
            m_WorkerThread.Start();
        }

        private void fetchResult()
        {
            try
            {
                long takeoffWeightKg;
                long landingWeightKg;

                // The weights are expressed in the tail's mass unit: the three kilogram settings
                // give kilograms and every other setting gives pounds. For example, 60,000 kg with
                // a pound tail becomes 132,277 in the pound branch.
                if (  m_Tail.KiloPounds == tKiloPounds.Kilograms 
                   || m_Tail.KiloPounds == tKiloPounds.KilogramsFeet 
                   || m_Tail.KiloPounds == tKiloPounds.KilogramsMeters 
                   )
                {
                    // Math.Round with zero decimals uses midpoint-to-even rounding, so 1234.5
                    // becomes 1234 and 1235.5 becomes 1236 before the cast to long.
                    takeoffWeightKg = (long)Math.Round(m_RWAnalysisJob.TakeoffActualWeight.In<AASUnits.ASMass.Kilogram>(), 0);
                    landingWeightKg = (long)Math.Round(m_RWAnalysisJob.LandingActualWeight.In<AASUnits.ASMass.Kilogram>(), 0);
                }
                else
                {
                    takeoffWeightKg = (long)Math.Round(m_RWAnalysisJob.TakeoffActualWeight.In<AASUnits.ASMass.Pound>(), 0);
                    landingWeightKg = (long)Math.Round(m_RWAnalysisJob.LandingActualWeight.In<AASUnits.ASMass.Pound>(), 0);
                }

                // The call runs synchronously on this worker thread, and the same airfield is
                // passed for both airfield arguments.
                byte[] rwAnalysisReport = m_APGServiceProxy.RunAnalysisAllRunwaysTOLD(m_CustomerProfile
                                                                                     , m_JobId
                                                                                     , m_Tail
                                                                                     , m_AirField
                                                                                     , m_AirField
                                                                                     , takeoffWeightKg
                                                                                     , landingWeightKg
                                                                                     );

                // A null response leaves the report null, so Succeeded stays false.
                if (rwAnalysisReport != null)
                {
                    RWAnalysisPDFReport = rwAnalysisReport;
                }
            }
            catch
            {
            }
            finally
            {
                // The empty catch turns every exception into a null report instead of letting it
                // escape the thread, and this finally clears the flag in every case, so waiting
                // getters are released.
                m_IsCalculating = false;
            }
        }

        public override bool Succeeded
        {
            get
            {
                // Join returns at once on a thread that has already ended, which covers the flag
                // turning false between the check and the Join. Once the flag is false, later
                // reads skip the wait.
                if (m_IsCalculating)
                {
                    m_WorkerThread.Join();
                }

                return base.Succeeded;
            }
        }

        public override byte[] RWAnalysisPDFReport
        {
            get
            {
                if (m_IsCalculating)
                {
                    // Waits the same way as Succeeded, so the report is never read while the
                    // worker may still write it.
                    m_WorkerThread.Join();
                }

                return base.RWAnalysisPDFReport;
            }
            // Writes the field held by ERunwayAnalysisResult; the worker uses this setter to
            // publish the report.
            protected set { base.RWAnalysisPDFReport = value; }
        }
    }
}
