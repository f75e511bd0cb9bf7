namespace SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces.Repository_Interfaces
{
    /// <summary>Repository of sovereign territories.</summary>
    public interface IMGISTerritoryRepository : IMGISRepository
    {
    }

    /// <summary>Repository of countries (states).</summary>
    public interface IMGISCountryRepository : IMGISRepository
    {
    }
}
