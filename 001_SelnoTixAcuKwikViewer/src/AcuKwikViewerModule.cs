/*
 * Builds the AC-U-KWIK viewer. The constructor creates the view and its view model, uses one title
 * string as both the view-model title and the module key, binds the view to the view model and
 * installs the view as content.
 */
using SelnoTix.UIInfrastructure.Interfaces;
using Infrastructure.BaseClasses;

namespace SelnoTix.AcuKwikViewer
{
    public class AcuKwikViewerModule : ModuleBase, IUniqueDataModule
    {
        public AcuKwikViewerModule(IModuleSpecification spec)
            : base(spec)
        {
            //Setting DataContext
            AcuKwikViewerView view = new AcuKwikViewerView();
            AcuKwikViewerViewModel viewModel = new AcuKwikViewerViewModel(this);

            viewModel.Title = "AC-U-KWIK";
            Key = viewModel.Title;
            view.DataContext = viewModel;

            Content = view;
        }

        public AcuKwikViewerViewModel ViewModel
        {
            get
            {
                // This cast works only while Content still holds a view whose DataContext is the
                // view model bound in the constructor.
                return (AcuKwikViewerViewModel)this.Content.DataContext;
            }
        }

        public string Key { get; private set; }
    }
}
