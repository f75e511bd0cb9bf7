/*
 * Code-behind for the import routes view, which only loads its XAML layout when constructed.
 */
namespace SelnoTix.RouteEditor.View
{using SelnoTix.RouteEditor.ViewModel;
    using System.Windows;
    using System.Windows.Controls;

    /// <summary>
    /// Interaction logic for ImportRoutesView.xaml
    /// </summary>
    public partial class ImportRoutesView : UserControl
    {
        public ImportRoutesView()
        {
            this.InitializeComponent();
        }
    }
}
