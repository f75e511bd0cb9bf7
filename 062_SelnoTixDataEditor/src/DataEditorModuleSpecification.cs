/*
 * Supplies the data editor's factory and its ribbon placement. CreateModule builds a
 * DataEditorModule for the given user and passes this specification along to it. The launch
 * definition puts a button for the editor into the edit group of the ribbon's data page.
 */
using SelnoTix.FlightPlanningViewBaseClasses.Utility;
using SelnoTix.UIInfrastructure.Interfaces;
using ASInterfaces.UserInterfaces;
using PelveTec.StringRessources;
using Infrastructure.BaseClasses;

namespace SelnoTix.DataEditor
{
    public class DataEditorModuleSpecification : UserDependentModuleSpecificationBase
    {
        public override IModule CreateModule(IUser user)
        {
            return new DataEditorModule(this, user);
        }

        /// <summary>
        /// The module can always be launched, since no condition is checked here.
        /// </summary>
        public override bool CanExecute => true;

        public override ModuleLaunchDefinition LaunchDefintion
        {
            get
            {
                // Each read of this property builds a new definition and loads the icon image
                // again.
                var def = new RibbonLaunchDefinition
                {
                    GroupName = RibbonStringResources.Ribbon_DataPage_EditGroup,
                    ButtonTitle = RibbonStringResources.Ribbon_DataPage_EditGroup_DataEditorItem,
                    Image = BitmapLoader.Instance.Load("Data-Editor.png", ImageCategory.ToolbarIcon),
                    PageName = RibbonStringResources.Ribbon_DataPage,
                    UserChildTemplate = RibbonStringResources.Ribbon_DataPage_EditGroup_DataEditorItem_User,
                    OrderPriority = 1,
                };

                return def;
            }
        }
    }
}
