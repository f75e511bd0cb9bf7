namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    /// <summary>
    /// Runway analysis result.
    /// </summary>
    public interface IERunwayAnalysisResult : IERunwayAnalysisBase
    {
        bool Succeeded { get; }
    }
}
