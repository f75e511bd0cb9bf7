/*
 * Builds the data editor module and decides whether closing it should prompt the user. The
 * constructor gives the module an empty ribbon collection, creates the view and a view model that
 * receives the module itself, and sets that view model as the view's data context before making
 * the view the module content. The close check later reads the view model back through that
 * content, so it warns only when some editor item is dirty.
 */
using System.Linq;
using SelnoTix.DataEditor.View;
using SelnoTix.DataEditor.ViewModel;
using SelnoTix.DataEditor.ViewModel.DataEditorItems;
using SelnoTix.FlightPlanningViewBaseClasses.Interface;
using SelnoTix.UIInfrastructure.Interfaces;
using ASInterfaces.UserInterfaces;
using Infrastructure.BaseClasses;

namespace SelnoTix.DataEditor
{
    public class DataEditorModule : BaseUserDependentModule, INAVDependentModule, IShouldWarnUserBeforeClosing
    {
        public DataEditorModule(IModuleSpecification specification, IUser user) : base(specification, user)
        {
            RibbonContent = new System.Collections.ObjectModel.ObservableCollection<UIInfrastructure.Ribbon.ASRibbonContextPageGroup>();
            var view = new DataEditorView();

            var viewModel = new DataEditorViewModel(this)
            {
                Title = "Data editor"
            };

            // IsDirty finds the view model only through this data context.
            view.DataContext = viewModel;
            Content = view;
        }

        public bool ShouldWarnUserBeforeClosing()
        {
            return IsDirty;
        }

        private bool IsDirty
        {
            get
            {
                // Missing content, or a data context of another type, leaves null, and closing
                // then goes ahead without a warning.
                var viewModel = Content?.DataContext as DataEditorViewModel;

                if (viewModel == null)
                {
                    return false;
                }
                
                // A null item list counts as clean, and so does an empty one.
                if (viewModel.DataEditorItems == null || !viewModel.DataEditorItems.Any())
                {
                    return false;
                }
                
                return viewModel.DataEditorItems.Any(i => i.IsDirty);
            }
        }
    }
}
