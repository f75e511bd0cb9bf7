using System.Collections.Generic;
using ASInterfaces.UserInterfaces;
using Infrastructure.Interfaces;

namespace SelnoTix.UIInfrastructure.Interfaces
{
    /// <summary>
    /// Interface for module dependent on at least 1 user to work properly
    /// </summary>
    public interface IUserDependentModuleSpecification : IModuleSpecification
    {
        /// <summary>
        /// Creates a module bound to the given user.
        /// </summary>
        IModule CreateModule(IUser user);

        /// <summary>
        /// Overridden by Modules that needs to perform checks before open
        /// </summary>
        /// <returns></returns>
        IEnumerable<IEnviromenteCheck> GenerateEnviromenteChecks(IUser user);

        /// <summary>
        /// Determines if this module should have just one instance, or many instances for each user
        /// </summary>
        bool StartAsMultipleUsers { get; }
    }
}
