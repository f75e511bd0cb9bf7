/*
 * Code-behind for the export routes view, which only loads its XAML layout when constructed.
 */
namespace SelnoTix.RouteEditor.View
{
    using SelnoTix.RouteEditor.ViewModel;
    using System.Windows;
    using System.Windows.Controls;

    /// <summary>
    /// Interaction logic for ExportRoutesView.xaml
    /// </summary>
    public partial class ExportRoutesView : UserControl
    {
        public ExportRoutesView()
        {
            this.InitializeComponent();
        }
    }
}
