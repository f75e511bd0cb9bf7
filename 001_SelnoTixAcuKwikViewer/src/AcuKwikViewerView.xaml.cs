/*
 * Shows a downloaded document in a browser control by following the view model's changes rather
 * than through a binding. When the DataContext changes, the change handler moves from the old view
 * model to the new one. Each later DocumentSource change that carries bytes is wrapped in a stream
 * and loaded into documentBrowser.
 */
using System.ComponentModel;
using System.IO;
using System.Windows;
using System.Windows.Controls;

namespace SelnoTix.AcuKwikViewer
{
    /// <summary>
    /// Codes typed above; the airport guide that the view model downloads is shown below.
    /// </summary>
    public partial class AcuKwikViewerView : UserControl
    {
        public AcuKwikViewerView()
        {
            InitializeComponent();
            // The view model usually arrives after construction, so subscribing here follows every
            // DataContext swap instead of reading it once.
            DataContextChanged += OnDataContextChanged;
        }

        private void OnDataContextChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            // Unhooking the replaced view model stops it from still pushing documents into this
            // view.
            if (e.OldValue is AcuKwikViewerViewModel oldViewModel)
            {
                oldViewModel.PropertyChanged -= OnViewModelPropertyChanged;
            }
            if (e.NewValue is AcuKwikViewerViewModel newViewModel)
            {
                newViewModel.PropertyChanged += OnViewModelPropertyChanged;
            }
        }

        private void OnViewModelPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            var viewModel = (AcuKwikViewerViewModel)sender;
            // A null DocumentSource is ignored, so clearing it leaves the last document on screen.
            if (e.PropertyName == nameof(AcuKwikViewerViewModel.DocumentSource) && viewModel.DocumentSource != null)
            {
                documentBrowser.NavigateToStream(new MemoryStream(viewModel.DocumentSource));
            }
        }
    }
}
