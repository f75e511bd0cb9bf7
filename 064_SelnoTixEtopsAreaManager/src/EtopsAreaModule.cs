using System.Windows.Controls;
using SelnoTix.FlightPlanningViewBaseClasses.Interface;
using SelnoTix.UIInfrastructure.Interfaces;
using ASInterfaces.UserInterfaces;
using PelveTec.StringRessources;
using Infrastructure.BaseClasses;

namespace SelnoTix.EtopsAreaManager
{
    /// <summary>
    /// Represents <see cref="EtopsAreaView"/> module UI.
    /// It initializes and handles user interactions.
    /// </summary>
    public class EtopsAreaModule : BaseUserDependentModule, ISharedDataDependentModule, IShouldWarnUserBeforeClosing
    {
        #region Public Properties
        /// <summary>
        /// The cast holds only while the view's DataContext is the view model set in the
        /// constructor.
        /// </summary>
        public EtopsAreaViewModel ViewModel => (EtopsAreaViewModel)Content.DataContext;
        #endregion Public Properties

        #region Construction and Initializing
        /// <summary>
        /// Creates a new instance of the Etops Area module.
        /// </summary>
        public EtopsAreaModule(IModuleSpecification spec, IUser user) :
            base(spec, user)
        {
            var viewModel = new EtopsAreaViewModel(this);
            viewModel.Title = RibbonStringResources.Ribbon_DataPage_NavDataGroup_EtopsAreas;

            Content = new EtopsAreaView();
            Content.DataContext = viewModel;
            // The ribbon content comes from the same view model instance that serves as the view's
            // DataContext.
            RibbonContent = viewModel.RibbonItems;

            RibbonContextTitle = RibbonStringResources.Ribbon_DataPage_NavDataGroup_EtopsAreas;
        }
        #endregion Construction and Initializing

        #region Public Functions
        /// <summary>
        /// Checks if there are any unsaved data that the user need to close in order to close the module.
        /// </summary>
        /// <returns>True if data needs to be saved or the user needs to blow altogether before closeing the module.</returns>
        public bool ShouldWarnUserBeforeClosing()
        {
            // This always returns true, so closing always prompts, whether or not any area has
            // unsaved changes.
            return true;
        }
        #endregion Public Functions
    }
}
