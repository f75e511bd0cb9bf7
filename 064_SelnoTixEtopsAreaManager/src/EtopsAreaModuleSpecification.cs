/*
 * Describes the ETOPS area module to the module system: CreateModule builds an EtopsAreaModule
 * bound to this specification and the given user, and that module's constructor sets up the view
 * model and view; LaunchDefintion supplies the ribbon button's titles, group, page and image.
 */
using SelnoTix.FlightPlanningViewBaseClasses.Utility;
using SelnoTix.UIInfrastructure.Interfaces;
using ASInterfaces.UserInterfaces;
using PelveTec.StringRessources;
using Infrastructure.BaseClasses;

namespace SelnoTix.EtopsAreaManager
{
    /// <summary>
    /// Represents the <see cref="EtopsAreaModule"/> module and  handles it's settings.
    /// </summary>
    public class EtopsAreaModuleSpecification : UserDependentModuleSpecificationBase
    {
        #region IModuleSpecification Members ==================================
        /// <summary>
        /// Both flags are constant true and do not depend on the user or any state.
        /// </summary>
        public override bool IsSingleton => true;

        public override bool CanExecute => true;

        /// <summary>
        /// Creates a new instance of the Etops Area module.
        /// </summary>
        public override IModule CreateModule(IUser user)
        {
            return new EtopsAreaModule(this, user);
        }
        #endregion IModuleSpecification Members

        #region Public Properties
        /// <summary>
        /// Gets the launch definition for this module.
        /// </summary>
        public override ModuleLaunchDefinition LaunchDefintion
        {
            get
            {
                // A fresh definition is built, and the image loader called, on every read of this
                // property.
                var definition = new RibbonLaunchDefinition()
                {
                    ButtonTitle = RibbonStringResources.Ribbon_DataPage_NavDataGroup_EtopsAreas,
                    GroupName = RibbonStringResources.Ribbon_DataPage_NavDataGroup,
                    Image = BitmapLoader.Instance.Load("ETOPS-area-Manager.png", ImageCategory.Toolbar),
                    PageName = RibbonStringResources.Ribbon_HomePage,
                    UserChildTemplate = RibbonStringResources.Ribbon_DataPage_NavDataGroup_EtopsAreas_User
                };

                return definition;
            }
        }
        #endregion Public Properties
    }
}
