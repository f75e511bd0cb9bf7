using ASInterfaces.UserInterfaces;

namespace SelnoTix.UIInfrastructure.Interfaces
{
    /// <summary>
    ///     Module dependent on at least 1 user to work properly
    /// </summary>
    public interface IUserDependentModule : IModule
    {
        /// <summary>
        /// The user this module works for.
        /// </summary>
        IUser AssociatedUser { get; set; }
        bool IsUserLoggedIn { get; set; }
    }
}
