namespace SelnoTix.RouteEditor
{
    using System.Windows;

    /// <summary>
    /// The standalone route editor's window: the title and the module's view of its MainViewModel.
    /// </summary>
    public partial class MainWindow : Window
    {
        public MainWindow()
        {
            InitializeComponent();
        }
    }
}
