namespace ASInterfaces.ManagerInterfaces
{
    /// <summary>
    /// A manager that serves the whole application rather than one user; only these may be
    /// registered in the generic managers repository.
    /// </summary>
    public interface IGenericManager : IManager
    {
    }
}
