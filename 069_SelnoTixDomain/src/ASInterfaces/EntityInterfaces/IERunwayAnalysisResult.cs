namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    /// <summary>
    /// Runway analysis result.
    /// </summary>
    public interface IERunwayAnalysisResult : IERunwayAnalysisBase
    {
        bool Succeeded { get; }

        /// <summary>The PDF report of the analysis; null when there is none.</summary>
        byte[] RWAnalysisPDFReport { get; }
    }
}
