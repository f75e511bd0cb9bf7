/*
 * Describes how the route editor is launched from the ribbon. It places a button in the navigation
 * data group of the data page and creates a route editor module for the given user.
 */
using SelnoTix.FlightPlanningViewBaseClasses.Utility;
using Infrastructure.BaseClasses;
using SelnoTix.UIInfrastructure.Interfaces;
using PelveTec.StringRessources;

namespace SelnoTix.RouteEditor
{
    public class RouteEditorModuleSpecification : UserDependentModuleSpecificationBase
    {
        #region IModuleSpecification Members

        public override IModule CreateModule(ASInterfaces.UserInterfaces.IUser user)
        {
            // Passes itself as the specification, unlike the standalone start in App, which passes
            // null.
            return new RouteEditorModule(this, user);
        }

        public override bool CanExecute
        {
            get
            {
                // The module is always launchable, and no user or state is checked.
                return true;
            }
        }

        public override ModuleLaunchDefinition LaunchDefintion
        {
            get
            {
                // A new definition object is built on every read of this property, with its texts
                // taken from the ribbon string resources.
                RibbonLaunchDefinition launchDefinition = new RibbonLaunchDefinition();
                launchDefinition.ButtonTitle = RibbonStringResources.Ribbon_DataPage_NavDataGroup_RouteDataItem;
                launchDefinition.GroupName = RibbonStringResources.Ribbon_DataPage_NavDataGroup;
                launchDefinition.PageName = RibbonStringResources.Ribbon_DataPage;
                launchDefinition.UserChildTemplate = RibbonStringResources.Ribbon_DataPage_NavDataGroup_RouteDataItem_User;
                launchDefinition.Image = BitmapLoader.Instance.Load("Route-Data.png", ImageCategory.Ribbon);

                return launchDefinition;
            }
        }

        #endregion
    }
}
