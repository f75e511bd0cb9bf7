/*
 * Groups the results of several runway analysis jobs for one airport, aircraft and phase into a
 * single result, keyed by job specification. Results enter through the internal Add and are read
 * by position with TryGetResultItem or by enumerating the values. The composite succeeds only when
 * every job did, and its report is the first non-null job report.
 */
using SelnoTix.NavigationDatabase;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using System;
using SelnoTix.Utility.ASAviationCodes;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Domain.ASRWAnalysis.Entity
{
    public class ERunwayAnalysisCompositeResult : ERunwayAnalysisBase, IERunwayAnalysisResult, IEnumerable<IERunwayAnalysisResult>
    {
        /// <summary>
        /// Lookups by position follow this dictionary's enumeration order.
        /// </summary>
        private Dictionary<IERunwayAnalysisJobSpecification, IERunwayAnalysisResult> m_CompositeResults;

        public ERunwayAnalysisCompositeResult(IAirport airport, IEAircraft aircraft, RunwayAnalysisFlightPhase phase)
            : base(airport, aircraft, phase)
        {
            m_CompositeResults = new Dictionary<IERunwayAnalysisJobSpecification, IERunwayAnalysisResult>();
        }

        public IERunwayAnalysisJobSpecification TryGetResultItem(int idx, out IERunwayAnalysisResult result)
        {
            // An out-of-range index, including a negative one or any index on an empty composite,
            // returns null and sets result to null instead of throwing. ElementAt walks the
            // entries up to idx on each call.
            if (idx >= 0 && idx < m_CompositeResults.Count())
            {
                KeyValuePair<IERunwayAnalysisJobSpecification, IERunwayAnalysisResult> res = m_CompositeResults.ElementAt(idx);

                result = res.Value;
                return res.Key;
            }

            result = null;
            return null;
        }

        public IEnumerator<IERunwayAnalysisResult> GetEnumerator()
        {
            return m_CompositeResults.Values.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return m_CompositeResults.Values.GetEnumerator();
        }

        internal void Add(IERunwayAnalysisJobSpecification rwAnalysisJob, IERunwayAnalysisResult result)
        {
            // Dictionary.Add throws ArgumentException if the same job specification is added
            // twice.
            m_CompositeResults.Add(rwAnalysisJob, result);
        }

        public bool Succeeded
        {
            // All returns true on an empty dictionary, so a composite with no jobs reports
            // success. Proxy results block here until their worker finishes.
            get { return m_CompositeResults.All(r => r.Value.Succeeded); }
        }

        /// <summary>
        /// The first report among the jobs' results.
        /// </summary>
        public byte[] RWAnalysisPDFReport
        {
            // The getters are read lazily in enumeration order and stop at the first non-null
            // report.
            get { return m_CompositeResults.Values.Select(r => r.RWAnalysisPDFReport).FirstOrDefault(r => r != null); }
        }
    }
}
