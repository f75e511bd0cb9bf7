/*
 * Wraps the per-airport landing results of one analysis in a single settable list.
 */
using System.Collections.Generic;

using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.ASRWAnalysis.Adapter
{
    public class ERWALandingResult : IERWALandingResult
    {
        public List<IERWALandingAirportResult> LandingAirportResultList { get; set; }
    }
}
