/*
 * Base for module specifications that create modules without a user. Subclasses supply
 * CreateModule, and by default no environment checks are requested.
 */
using System.Collections.Generic;
using SelnoTix.UIInfrastructure.Interfaces;
using Infrastructure.Interfaces;

namespace Infrastructure.BaseClasses
{
    public abstract class NonUserDependentModuleSpecification : ModuleSpecificationBase, INonUserDependentModuleSpecification
    {
        public abstract IModule CreateModule();

        public virtual IEnumerable<IEnviromenteCheck> GenerateEnviromenteChecks()
        {
            return new List<IEnviromenteCheck>();
        }
    }
}
