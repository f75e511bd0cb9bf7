namespace SelnoTix.Domain.ASInterfaces.AdapterInterfaces
{
    /// <summary>
    /// What a data reload needs to reach its web service; the polling service casts it to the
    /// context kind it knows.
    /// </summary>
    public interface IWebServiceContext
    {
    }
}
