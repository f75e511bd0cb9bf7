/*
 * Describes the ribbon button for opening a draft flight, the environment checks that guard it,
 * and how it builds a DraftFlightModule for a user. CreateModule passes itself and the user to the
 * module, whose constructor then shows the file dialog. CanExecute is fixed at true, so
 * availability depends on the checks.
 */
using SelnoTix.FlightPlanningViewBaseClasses.Utility;
using SelnoTix.UIInfrastructure.Interfaces;
using ASInterfaces.UserInterfaces;
using PelveTec.StringRessources;
using Infrastructure.BaseClasses;
using Infrastructure.EnviromenteCheck;
using Infrastructure.Interfaces;
using System.Collections.Generic;

namespace SelnoTix.FlightPlanning
{
    public class DraftFlightModuleSpecification : UserDependentModuleSpecificationBase
    {
        public override IEnumerable<IEnviromenteCheck> GenerateEnviromenteChecks(IUser user)
        {
            // Checks the navigation connection and the corporate data of the user's current
            // account. The user must not be null because CurrentAccount is read directly.
            return new List<IEnviromenteCheck>
            {
                new NavConnectionCheck(),
                new CoroporateDataIsAvailableCheck(user.CurrentAccount, true, true, true)
            };
        }

        public override ModuleLaunchDefinition LaunchDefintion
        {
            get
            {
                var launchDefinition = new RibbonLaunchDefinition();
                launchDefinition.ButtonTitle = RibbonStringResources.Ribbon_HomePage_FlightPlanningGroup_OpenFlightPlanItem;
                launchDefinition.GroupName = RibbonStringResources.Ribbon_HomePage_FlightPlanningGroup;
                launchDefinition.PageName = RibbonStringResources.Ribbon_HomePage;
                // This reuses the new-flight item's user template string.
                launchDefinition.UserChildTemplate = RibbonStringResources.Ribbon_HomePage_FlightPlanningGroup_NewFlightPlanItem_User;
                launchDefinition.Image = BitmapLoader.Instance.Load("Open.png", ImageCategory.Ribbon);
                return launchDefinition;
            }
        }

        public override IModule CreateModule(IUser user)
        {
            return new DraftFlightModule(this, user);
        }

        public override bool CanExecute
        {
            get { return true; }
        }
    }
}
