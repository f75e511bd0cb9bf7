/*
 * Builds the airport information view for a child window. The constructor hands the service, the
 * initial code and the date to a DependencyInjector. The injector builds its container and returns
 * the wrapper view, which is stored as Content for GetMainView to return.
 */
using SelnoTix.Foundation.ASWebServices.Interfaces;
using SelnoTix.UIInfrastructure.Interfaces;
using ASInterfaces.UserInterfaces;
using Infrastructure.BaseClasses;
using MvvmFoundation.ModuleIntegration;

using System;

namespace WPFModule.AirportInformation
{
    public class ChildWindowComponent : BaseUserDependentModule
    {

        public ChildWindowComponent(IModuleSpecification specification, IUser user, IControlPanelService acuKwikDataService, string icaoCode, DateTime dateTime)
            : base(specification, user)
        {
            // A new injector is created for each component.
            DependencyInjector dependencyInjector = new DependencyInjector(this, AssociatedUser, acuKwikDataService, icaoCode, dateTime);
            Content = dependencyInjector.InitializeZaldeDorChildWindow();
        }

        public MvvmModuleWrapperView GetMainView()
        {
            // Content is always the wrapper view returned by InitializeZaldeDorChildWindow in the
            // constructor, so this cast holds.
            return (MvvmModuleWrapperView)Content;
        }
    }
}
