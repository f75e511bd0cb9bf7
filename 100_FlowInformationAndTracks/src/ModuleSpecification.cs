/*
 * Describes how the module is launched: a ribbon button with its image in the data page's
 * navigation data group. The module is always executable, and each request creates a new
 * ModuleComponent for the given user.
 */
using SelnoTix.UIInfrastructure.Interfaces;
using ASInterfaces.UserInterfaces;
using PelveTec.StringRessources;
using System.Drawing;
using SelnoTix.FlightPlanningViewBaseClasses.Utility;
using Infrastructure.BaseClasses;

namespace FlowInformationAndTracks
{
  public class ModuleSpecification : UserDependentModuleSpecificationBase
  {
    public override ModuleLaunchDefinition LaunchDefintion
    {
      // A new definition is built, and the image loaded, on every read of this property.
      get
      {
        var launchDefinition = new RibbonLaunchDefinition
        {
          PageName = RibbonStringResources.Ribbon_DataPage,
          GroupName = RibbonStringResources.Ribbon_DataPage_NavDataGroup,
          
          ButtonTitle = RibbonStringResources.Ribbon_DataPage_NavDataGroup_FlowInfoItem,
          Image = BitmapLoader.Instance.Load("Flow-Info-Tracks.png", ImageCategory.ModuleTaskLaunch),

          UserChildTemplate = RibbonStringResources.Ribbon_DataPage_NavDataGroup_User
        };

        return launchDefinition;
      }
    }

    public override bool CanExecute => true;

    public override IModule CreateModule(IUser user)
    {
      return new ModuleComponent(this, user);
    }
  }
}
