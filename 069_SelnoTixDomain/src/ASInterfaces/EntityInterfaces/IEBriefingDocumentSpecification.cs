namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    /// <summary>
    /// One document asked for in a briefing document request; adapters test for the kind they
    /// serve (NOTAMs, charts, weather).
    /// </summary>
    public interface IEBriefingDocumentSpecification
    {
    }
}
