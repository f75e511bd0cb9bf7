/*
 * Abstract contract for a runway-analysis backend. The calculation and report calls each take one
 * IERWARequest and return an IERWAResult, while the status call returns a list of airports for the
 * request.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;
using System.Collections.Generic;

namespace SelnoTix.Domain.ASRWAnalysis.Adapter
{
    public abstract class MRWAAdapter
    {
        public abstract IERWAResult CalculateRunwayAnalysis(IERWARequest request);

        public abstract IERWAResult CalculateLandingRunwayAnalysis(IERWARequest request);

        public abstract IERWAResult CalculateTakeoffRunwayAnalysis(IERWARequest request);

        public abstract IERWAResult CalculateTLRRunwayAnalysis(IERWARequest request);

        public abstract IERWAResult GetReport(IERWARequest request);

        public abstract IList<IAirport> GetRunwayAnalysisStatus(IERWARequest request);
    }
}
