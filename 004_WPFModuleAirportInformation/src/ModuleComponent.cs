/*
 * Builds the airport information module for the normal, non-child-window case. The constructor
 * passes the service to a DependencyInjector and stores the module wrapper view it returns as
 * Content.
 */
using SelnoTix.Foundation.ASWebServices.Interfaces;
using SelnoTix.UIInfrastructure.Interfaces;
using ASInterfaces.UserInterfaces;
using Infrastructure.BaseClasses;

namespace WPFModule.AirportInformation
{
    public class ModuleComponent : BaseUserDependentModule, IUniqueDataModule
    {

        public ModuleComponent(IModuleSpecification specification, IUser user, IControlPanelService acuKwikDataService)
            : base(specification, user)
        {
            DependencyInjector dependencyInjector = new DependencyInjector(this, AssociatedUser, acuKwikDataService);

            Content = dependencyInjector.InitializeZaldeDorModule();
        }
    }
}
