/*
 * Builds the route editor screen. The module creates its view with the user and a view model that
 * receives the module itself, then exposes the view as its content alongside an empty ribbon.
 */
using System.Windows.Controls;
using Infrastructure.BaseClasses;
using SelnoTix.RouteEditor.View;
using SelnoTix.RouteEditor.ViewModel;
using System.Collections.ObjectModel;
using SelnoTix.UIInfrastructure.Ribbon;
using SelnoTix.FlightPlanningViewBaseClasses.Interface;

namespace SelnoTix.RouteEditor
{
    public class RouteEditorModule : BaseUserDependentModule, INAVDependentModule, IShouldWarnUserBeforeClosing
    {
        public RouteEditorModule(UIInfrastructure.Interfaces.IModuleSpecification specification, ASInterfaces.UserInterfaces.IUser user)
            : base(specification, user)
        {
            // The collection starts empty, so the module adds no ribbon groups of its own.
            RibbonContent = new ObservableCollection<ASRibbonContextPageGroup>();

            RouteEditorView view = new RouteEditorView(user);
            RouteEditorViewModel viewModel = new RouteEditorViewModel(this);
            viewModel.Title = "Route editor";

            view.DataContext = viewModel;
            // The view model's handler runs when WPF raises Loaded on the view, so its setup waits
            // until the view is in the visual tree.
            view.Loaded += viewModel.RouteEditorViewLoaded;

            Content = view;
        }

        #region IShouldWarnUserBeforeClosing Members

        public bool ShouldWarnUserBeforeClosing()
        {
            return IsDirty;
        }

        private bool IsDirty { get; }

        #endregion
    }
}
