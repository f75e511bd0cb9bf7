using SelnoTix.FlightPlanningViewBaseClasses.Utility;
using SelnoTix.UIInfrastructure.Interfaces;
using ASConfiguration;
using ASInterfaces.UserInterfaces;
using Infrastructure.BaseClasses;
using Infrastructure.EnviromenteCheck;
using Infrastructure.Interfaces;
using System.Collections.Generic;
using System.Linq;
using PelveTec.StringRessources;
using System.Windows;

namespace SelnoTix.FlightList
{
    /// <summary>
    /// Describes the flight list module for the ribbon: a single instance, launchable only when
    /// offline mode is off and the environment checks pass.
    /// </summary>
    public class FlightListModuleSpecification : UserDependentModuleSpecificationBase
    {
        #region Properties

        /// <summary>
        /// Gets a value indicating whether the module is a singleton.
        /// </summary>
        /// <value>
        /// If true then this module will not be able to create more than one instance.
        /// </value>
        public override bool IsSingleton { get { return true; } }

        #endregion

        #region Methods

        /// <summary>
        /// Gets a value indicating whether the current instance of the ModuleSpecification can execute. This will define if you can launch the module.
        /// </summary>
        public override bool CanExecute { get { return !EApplication.GenericInstance.ApplicationSettings.OfflineModeEnabled; } }

        /// <summary>
        /// Creates an instance of IModule that are bound to this specification.
        /// </summary>
        /// <param name="user">The user.</param>
        /// <returns></returns>
        public override IModule CreateModule(IUser user)
        {
            // Every call builds a new module with its own view and view model, and hands this
            // specification to it.
            return new FlightListModule(this, user);
        }

        /// <summary>
        /// Generates an enumrator with checks that returns a values indicating whether this module can execute,
        /// the enviromentecheck provides a message that explains why the checks returned false.
        /// </summary>
        /// <returns>Enumerable of checks that needs to run to test wheter this module can launch. Has to be defined for every module</returns>
        public override IEnumerable<IEnviromenteCheck> GenerateEnviromenteChecks(IUser user)
        {
            // user.CurrentAccount is read while the list is built, so a null user throws here
            // before any check runs. The corporate data check demands its GIS, Assets and
            // Configuration folders all at once.
            return new List<IEnviromenteCheck>
            {
                new IsUserValidCheck(user),
                new IsCSVDataValidCheck(user),
                new NavConnectionCheck(),
                new CoroporateDataIsAvailableCheck(user.CurrentAccount, true, true, true),
                new AccountClosedCheck(user.CurrentAccount)
            };
        }

        /// <summary>
        /// Returns the launch defintion for this module. This essentially defines how is module will be presented when lauched.
        /// For example you can define the name of the module and in which GroupBox it will be presented in the RibbonMenu.
        /// </summary>
        /// <value>
        ///   The launch defintion.
        /// </value>
        public override ModuleLaunchDefinition LaunchDefintion
        {
            get
            {
                // A new definition, including a fresh image load, is built on every read of this
                // property.
                RibbonLaunchDefinition launchDefinition = new RibbonLaunchDefinition();
                launchDefinition.ButtonTitle = RibbonStringResources.Ribbon_HomePage_FlightPlanningGroup_FlightListItem;
                launchDefinition.GroupName = RibbonStringResources.Ribbon_HomePage_FlightPlanningGroup;
                launchDefinition.PageName = RibbonStringResources.Ribbon_HomePage;
                launchDefinition.UserChildTemplate = RibbonStringResources.Ribbon_HomePage_FlightPlanningGroup_FlightListItem_User;
                launchDefinition.OrderPriority = 3;
                launchDefinition.Image = BitmapLoader.Instance.Load("Flight-List.png");

                return launchDefinition;
            }
        }
        #endregion
    }
}
