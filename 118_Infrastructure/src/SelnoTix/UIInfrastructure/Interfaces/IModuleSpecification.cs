/*
 * Describes a launchable module to the host: whether it is single-instance and may run, its launch
 * button data, its ribbon context title and the application events it subscribes to.
 */
using System.Collections.Generic;
using Infrastructure.BaseClasses;

namespace SelnoTix.UIInfrastructure.Interfaces
{
    /// <summary>
    /// Generic interface for all modules
    /// </summary>
    public interface IModuleSpecification
    {
        bool IsSingleton { get; }
        bool CanExecute { get; }
        ModuleLaunchDefinition LaunchDefintion { get; }

        string PPS8ProgramVersion { get; set; }

        string RibbonContextTitle { get; }

        IEnumerable<IApplicationEventRegistration> ApplicationEventRegistrations { get; }
        /// <summary>
        /// ModuleSpecificationBase raises this through RaiseRequestApplicationAction, with itself
        /// as the sender.
        /// </summary>
        event RequestApplicationActionHandler RequestApplicationAction;
    }
}
