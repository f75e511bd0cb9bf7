using Infrastructure.Interfaces;
using System.Collections.Generic;

namespace SelnoTix.UIInfrastructure.Interfaces
{
    public interface INonUserDependentModuleSpecification : IModuleSpecification
    {
        /// <summary>
        /// Creates a module that needs no logged-in user.
        /// </summary>
        IModule CreateModule();

        /// <summary>
        /// Overridden by Modules that needs to perform checks before open
        /// </summary>
        /// <returns></returns>
        IEnumerable<IEnviromenteCheck> GenerateEnviromenteChecks();
    }
}
