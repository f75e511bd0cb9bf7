/*
 * Registers the NAV database viewer as a user-dependent module. The specification creates the
 * module for a user and describes the ribbon button that launches it. The module's constructor
 * builds the databases view, gives it a view model that holds the module itself, and makes that
 * view the module's content.
 */
using SelnoTix.FlightPlanningViewBaseClasses.Utility;
using SelnoTix.UIInfrastructure.Interfaces;
using PelveTec.StringRessources;
using Infrastructure.BaseClasses;
using System.Windows.Controls;
using ASViewModels = SelnoTix.UIInfrastructure.ViewModels;
using ASInterface = ASInterfaces.UserInterfaces;

namespace NavDatabaseViewer
{
    public class NavDatabaseViewerModule : BaseUserDependentModule, INAVDependentModule
    {
        public NavDatabaseViewerModule(IModuleSpecification spec, ASInterface.IUser user)
            : base(spec, user)
        {
            NavDatabasesView navDatabasesView = new NavDatabasesView();

            // The view model receives the module itself, which is how later code reaches the
            // associated user; the title is fixed text.
            NavDatabasesViewModel viewModel = new NavDatabasesViewModel(this)
            {
                Title = "NAV databases"
            };
            navDatabasesView.DataContext = viewModel;

            // The module shows the view, which has its view model already attached as DataContext.
            Content = navDatabasesView;
        }
    }

    public class NavDatabaseViewerModuleSpecification : UserDependentModuleSpecificationBase
    {
        /// <summary>
        /// Always true, so the specification never blocks launching.
        /// </summary>
        public override bool CanExecute
        {
            get { return true; }
        }

        /// <summary>
        /// Each call creates a new module bound to the given user.
        /// </summary>
        public override IModule CreateModule(ASInterface.IUser user)
        {
            return new NavDatabaseViewerModule(this, user);
        }

        public override ModuleLaunchDefinition LaunchDefintion
        {
            get
            {
                // A new definition, with a freshly loaded image, is built on every read of this
                // property.
                RibbonLaunchDefinition launchDef = new RibbonLaunchDefinition()
                {
                    ButtonTitle = RibbonStringResources.Ribbon_DataPage_NavDataGroup_DatabasesItem,
                    GroupName = RibbonStringResources.Ribbon_DataPage_NavDataGroup,
                    PageName = RibbonStringResources.Ribbon_DataPage,
                    UserChildTemplate = RibbonStringResources.Ribbon_DataPage_NavDataGroup_DatabasesItem_User,
                    Image = BitmapLoader.Instance.Load("Databases.png", ImageCategory.Color),
                };

                return launchDef;
            }
        }
    }
}
