using System.Windows.Controls;

namespace NavDatabaseViewer
{
    /// <summary>
    /// Interaction logic for NavDatabasesView.xaml
    /// </summary>
    public partial class NavDatabasesView : UserControl
    {

        /// <summary>
        /// Code-behind holds no logic. The DataContext and behaviour come from XAML and the view
        /// model.
        /// </summary>
        public NavDatabasesView()
        {
            InitializeComponent();
            
        }

    }
}
