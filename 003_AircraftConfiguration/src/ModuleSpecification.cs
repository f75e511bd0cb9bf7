/*
 * Tells the host how to launch the module and how to create it. The module appears as a ribbon
 * button in the data page's edit group, with a title, an image, a user template and an order
 * priority. CanExecute always returns true, and CreateModule builds a ModuleComponent for the
 * given user.
 */
using Infrastructure.BaseClasses;
using SelnoTix.UIInfrastructure.Interfaces;
using ASInterfaces.UserInterfaces;
using SelnoTix.FlightPlanningViewBaseClasses.Utility;
using PelveTec.StringRessources;

namespace AircraftConfiguration
{
    public class ModuleSpecification : UserDependentModuleSpecificationBase
    {
        public override ModuleLaunchDefinition LaunchDefintion
        {
            get
            {
                // Each read of this property builds a new definition and calls BitmapLoader again.
                var launchDefinition = new RibbonLaunchDefinition()
                {
                    PageName = RibbonStringResources.Ribbon_DataPage,
                    GroupName = RibbonStringResources.Ribbon_DataPage_EditGroup
                };
                launchDefinition.ButtonTitle = RibbonStringResources.Ribbon_DataPage_EditGroup_EditAcftConfigurationsItem;
                launchDefinition.Image = BitmapLoader.Instance.Load("Edit-Aircraft-Configuration.png", ImageCategory.Ribbon);
                launchDefinition.UserChildTemplate = RibbonStringResources.Ribbon_DataPage_EditGroup_EditAcftConfigurationsItem_User;
                launchDefinition.OrderPriority = 4;
                return launchDefinition;
            }
        }
        public override bool CanExecute => true;

        public override IModule CreateModule(IUser user)
        {
            // Each call creates a separate ModuleComponent with its own injector.
            return new ModuleComponent(this, user);
        }
    }
}
