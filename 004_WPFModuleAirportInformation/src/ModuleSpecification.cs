/*
 * Describes the airport information module to the host: how the ribbon launches it, that it can
 * always run, and how to create it. It can be created either as a full module or as a child window
 * view. Each creation fetches a new control panel service from WebServiceFactoryFacade and passes
 * it to a new component, which builds its own DependencyInjector.
 */
using SelnoTix.FlightPlanningViewBaseClasses.Utility;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Foundation.ASWebServices.Interfaces;
using SelnoTix.UIInfrastructure.Interfaces;
using ASInterfaces.UserInterfaces;
using Infrastructure.BaseClasses;
using MvvmFoundation.ModuleIntegration;

using System;
using System.Windows.Media;

namespace WPFModule.AirportInformation
{
    public class ModuleSpecification : UserDependentModuleSpecificationBase, IModuleRunAsChildWindowSpecification
    {
        #region UserDependentModuleSpecificationBase

        public override ModuleLaunchDefinition LaunchDefintion
        {
            get
            {
                // A new definition, with a freshly loaded image, is built on every read of this
                // property.
                return new RibbonLaunchDefinition
                {
                    ButtonTitle = PelveTec.StringRessources.RibbonStringResources.Ribbon_DataPage_AirportInfoGroup_AirportInfoItem,
                    GroupName = PelveTec.StringRessources.RibbonStringResources.Ribbon_DataPage_AirportInfoGroup,
                    Image = (ImageSource)BitmapLoader.Instance.Load("Airport-Information.png", ImageCategory.General),
                    PageName = "PAGENAME",
                    UserChildTemplate = PelveTec.StringRessources.RibbonStringResources.Ribbon_DataPage_AirportInfoGroup_User
                };
            }
        }

        public override bool CanExecute
        {
            get
            {
                return true; //because no flight is needed
            }
        }

        public override IModule CreateModule(IUser user)
        {
            IControlPanelService acuKwikDataService = WebServiceFactoryFacade.GetControlPanelService();
            return new ModuleComponent(this, user, acuKwikDataService);
        }
        #endregion

        /// <summary>
        /// args must hold the initial code as a string at index 0 and the date as a DateTime at
        /// index 1. With fewer arguments or other types, the cast or index throws before any
        /// component is created.
        /// </summary>
        public MvvmModuleWrapperView CreateChildWindowView(IUser user, params object[] args)
        {
            string icaoCode = (string)args[0];
            DateTime dateTime = (DateTime)args[1];
            IControlPanelService acuKwikDataService = WebServiceFactoryFacade.GetControlPanelService();
            ChildWindowComponent childWindow = new ChildWindowComponent(this, user, acuKwikDataService, icaoCode, dateTime);
            return childWindow.GetMainView();
        }
    }
}
