using System.Windows.Controls;

namespace WPFModule.AirportInformation.Views
{
    /// <summary>
    /// The contact being created or edited, with save, delete and cancel.
    /// </summary>
    public partial class PopupContactView : UserControl
    {
        public PopupContactView()
        {
            InitializeComponent();
        }
    }
}
