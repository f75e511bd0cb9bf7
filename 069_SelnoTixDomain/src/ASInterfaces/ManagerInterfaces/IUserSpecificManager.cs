using ASInterfaces.UserInterfaces;

namespace ASInterfaces.ManagerInterfaces
{
    /// <summary>
    /// Interface describing properties of manager_interfaces, which are common for all of them
    /// </summary>
    public interface IUserSpecificManager : IManager
    {
        IUser User { get; }
    }
}
