/*
 * Code-behind for the delete dialog control. It only loads its markup and has no logic of its own.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media.Animation;


namespace AircraftConfiguration.Views.AircraftConfigurationDeleteDialog
{
    /// <summary>
    /// Interaktionslogik für AircraftConfigurationDeleteDialog.xaml
    /// </summary>
    public partial class AircraftConfigurationDeleteDialog : UserControl
    {
        public AircraftConfigurationDeleteDialog()
        {
            InitializeComponent();
        }
    }
}
