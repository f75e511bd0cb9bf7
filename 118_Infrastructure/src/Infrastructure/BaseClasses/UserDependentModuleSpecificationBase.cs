/*
 * Base for specifications whose modules are created for a given user. By default no environment
 * checks run and StartAsMultipleUsers is true.
 */
using System.Collections.Generic;
using SelnoTix.UIInfrastructure.Interfaces;
using ASInterfaces.UserInterfaces;
using Infrastructure.Interfaces;

namespace Infrastructure.BaseClasses
{
    public abstract class UserDependentModuleSpecificationBase : ModuleSpecificationBase, IUserDependentModuleSpecification
    {
        public abstract IModule CreateModule(IUser user);

        public virtual IEnumerable<IEnviromenteCheck> GenerateEnviromenteChecks(IUser user)
        {
            return new List<IEnviromenteCheck>();
        }

        /// <summary>
        /// True permits separate instances for different users rather than a single instance.
        /// </summary>
        public virtual bool StartAsMultipleUsers => true;
    }
}
