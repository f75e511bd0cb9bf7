using System.Collections.Generic;
using SelnoTix.UIInfrastructure.Interfaces;

namespace Infrastructure.BaseClasses
{
    public abstract class ModuleSpecificationBase : IModuleSpecification
    {
        protected void RaiseRequestApplicationAction(ApplicationActionEventArgs args)
        {
            // Raises nothing when no handler is subscribed.
            RequestApplicationAction?.Invoke(this, args);
        }

        public event RequestApplicationActionHandler RequestApplicationAction;
        /// <summary>
        /// False by default, so several instances are allowed unless overridden.
        /// </summary>
        public virtual bool IsSingleton => false;
        public abstract bool CanExecute { get; }
        public abstract ModuleLaunchDefinition LaunchDefintion { get; }
        public string PPS8ProgramVersion { get; set; }

        //this is used if you need to extend beyond file menu and ribbon, as can be defined in the module specification.
        public virtual string RibbonContextTitle { get; set; }

        /// <summary>
        /// Each read builds a new empty list, so by default a module registers for no application
        /// events.
        /// </summary>
        public virtual IEnumerable<IApplicationEventRegistration> ApplicationEventRegistrations => new List<IApplicationEventRegistration>();
    }
}
