/*
 * Groups analysis runways into takeoff-and-landing, takeoff-only and landing-only lists, each
 * copied into a new list at construction, and merges two groupings category by category.
 */
using System.Collections.Generic;
using System.Linq;
using System.Collections;

namespace SelnoTix.Domain.ASRWAnalysis.Entity.Runway_Types
{
    public class ERWAnalysisLandingportList
    {
        /// <summary>
        /// Each sequence is enumerated once into its own list; a null argument makes its foreach
        /// throw NullReferenceException.
        /// </summary>
        public ERWAnalysisLandingportList(IEnumerable<EAnalysisEnabledRunway> takeoffLandingRunways, IEnumerable<EAnalysisEnabledRunway> takeoffRunways, IEnumerable<EAnalysisEnabledRunway> landingRunways)
        {
            TakeoffLandingRunways = new List<EAnalysisEnabledRunway>();
            foreach (EAnalysisEnabledRunway erw in takeoffLandingRunways)
            {
                TakeoffLandingRunways.Add(erw);
            }

            TakeoffRunways = new List<EAnalysisEnabledRunway>();
            foreach (EAnalysisEnabledRunway erw in takeoffRunways)
            {
                TakeoffRunways.Add(erw);
            }

            LandingRunways = new List<EAnalysisEnabledRunway>();
            foreach (EAnalysisEnabledRunway erw in landingRunways)
            {
                LandingRunways.Add(erw);
            }
        }

        public ERWAnalysisLandingportList Union(ERWAnalysisLandingportList other)
        {
            // A null or identical argument returns this instance itself, not a copy, so later
            // changes to its lists stay shared.
            if (other == null || other == this)
            {
                return this;
            }
            else
            {
                // Enumerable.Union removes duplicates by default equality, which this class leaves
                // as reference equality: the same runway object appears once, while two distinct
                // objects with equal values both stay.
                return new ERWAnalysisLandingportList(TakeoffLandingRunways.Union(other.TakeoffLandingRunways),
                    TakeoffRunways.Union(other.TakeoffRunways),
                    LandingRunways.Union(other.LandingRunways));
            }
        }

        public List<EAnalysisEnabledRunway> LandingRunways { get; set; }
        public List<EAnalysisEnabledRunway> TakeoffRunways { get; set; }
        public List<EAnalysisEnabledRunway> TakeoffLandingRunways { get; set; }
    }
}
