/*
 * Code-behind for the module's main view. The given view model becomes the DataContext, and
 * SetInitialViewModel and the Loaded handler forward calls to it.
 */
using MvvmFoundation;
using System.Windows;
using System.Windows.Controls;

namespace MvvmFoundation.ModuleIntegration
{
    /// <summary>
    /// Interaction logic for MainView.xaml
    /// </summary>
    public partial class MainView : UserControl
    {
        public MainView(IMainViewModel viewModel)
        {
            InitializeComponent();
            DataContext = viewModel;
        }

        public void SetInitialViewModel()
        {
            (DataContext as IMainViewModel).SetInitialViewModel();
        }

        /// <summary>
        /// WPF can raise Loaded more than once, so BuildUpViewModel may run repeatedly. The
        /// explicit cast throws if the DataContext is not an IViewModel.
        /// </summary>
        private void Control_Loaded(object sender, RoutedEventArgs e)
        {
            ((IViewModel)(DataContext as IMainViewModel)).BuildUpViewModel();
        }
    }
}
