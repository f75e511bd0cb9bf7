/*
 * Code-behind that binds an injected view model as its DataContext and forwards setup and
 * load-time build-up calls to it.
 */
using System.Windows.Controls;
using System.Windows;

namespace MvvmFoundation.PopupHandling
{
    /// <summary>
    /// Interaction logic for MainView.xaml
    /// </summary>
    public partial class MainView
    {
        public MainView(IMainViewModel viewModel)
        {
            // required to initialize variables
            InitializeComponent();

            // Both methods below cast DataContext back to IMainViewModel, so a DataContext of any
            // other type makes them throw.
            DataContext = viewModel;
        }

        public void SetInitialViewModel()
        {
            (DataContext as IMainViewModel).SetInitialViewModel();
        }

        /// <summary>
        /// Runs on each Loaded event.
        /// </summary>
        void Control_Loaded(object sender, RoutedEventArgs e)
        {
            (DataContext as IMainViewModel).BuildUpViewModel();
        }
    }
}
