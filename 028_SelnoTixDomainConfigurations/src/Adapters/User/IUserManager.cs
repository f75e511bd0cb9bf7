using ASInterfaces.ManagerInterfaces;

namespace SelnoTix.Domain.Configurations.Adapters.User
{
    /// <summary>
    /// The manager of the installed users (MUserManager).
    /// </summary>
    public interface IUserManager : IGenericManager
    {
    }
}
