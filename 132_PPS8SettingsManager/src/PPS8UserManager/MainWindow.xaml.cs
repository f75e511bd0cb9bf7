using System.Windows;
using ConfigurationUtilities;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Utility.ASErrorHandling;
using Telerik.Windows.Controls;

namespace PPS8UserManager
{
    /// <summary>
    /// Interaction logic for MainWindow.xaml
    /// </summary>
    public partial class MainWindow
    {
        public MainWindow()
        {
            // The theme is set before InitializeComponent so the controls created from XAML pick
            // it up.
            StyleManager.ApplicationTheme = new SummerTheme();
            InitializeComponent();
            InitializeWebServiceFactories();
            // The view model is created after the control panel service is registered, in case it
            // uses that service.
            DataContext = new UserManagerViewModel();
            //Initialize the config helper so it can handles config requests and put it in a static class for settingsmanager window use
            ConfigurationHelper.ConfigInitialize();
        }

        private void InitializeWebServiceFactories()
        {
            WebServiceFactoryFacade.RegisterControlPanelService(null);
        }

        private void MainWindow_OnUnloaded(object sender, RoutedEventArgs e)
        {
            // Saves user settings when the window unloads; changes made after this point are not
            // saved.
            PPS8SettingsManager.Properties.Settings.Default.Save();
        }
    }
}
