/*
 * Code-behind for a user control that only loads its markup.
 */
using System.Windows.Controls;

namespace SelnoTix.FlightPlanning.View
{
    public partial class DriftdownView : UserControl
    {
        public DriftdownView()
        {
            InitializeComponent();
        }
    }
}
