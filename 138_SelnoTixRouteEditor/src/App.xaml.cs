/*
 * Starts the route editor as a standalone window. It registers the manager factory and shared
 * helpers, picks the user, and then shows a maximized main window bound to a new route editor
 * module.
 */
namespace SelnoTix.RouteEditor
{
    using SelnoTix.RouteEditor.View;
    using SelnoTix.RouteEditor.ViewModel;
    using System.Windows;

    /// <summary>
    /// Interaction logic for App.xaml
    /// </summary>
    public partial class App : Application
    {
        private void Application_Startup(object sender, StartupEventArgs e)
        {
            // This runs first so that the application instance read by the later steps is built
            // with the route editor's factory.
            ASConfiguration.EApplication.StartApplication(SelnoTix.RouteEditor.RouteEditorManagerFactory.Instance);
            // The legacy settings and the routes reach the application and the route helper through these, as in the shell.
            SelnoTix.Legacy.EApplicationAccessor.SetApplicationInstance(ASConfiguration.EApplication.Instance);
            SelnoTix.Domain.ASRoute.FlightRouteController.FlightRouteHelper.FlightRouteHelperLocator.Helper = new SelnoTix.Domain.ASRoute.FlightRouteController.FlightRouteHelper.FlightRouteHelper();
            ConfigurationUtilities.ConfigurationHelper.ConfigInitialize();
            SelnoTix.Foundation.ASWebServices.WebServiceFactoryFacade.RegisterTokenService();
            SelnoTix.Foundation.ASWebServices.WebServiceFactoryFacade.RegisterWebConfigurationsService();

            ASInterfaces.UserInterfaces.IUser user = null;
            // With no command-line arguments, the user comes from the application settings. With
            // any argument, the user stays null and the module is built without one.
            if (e.Args.Length < 1)
            {
                user = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.CurrentUser;
            }
            
            // This must run on the UI thread before any view model marshals work through the
            // dispatcher helper.
            GalaSoft.MvvmLight.Threading.DispatcherHelper.Initialize();
            MainWindow window = new MainWindow();

            // There is no module specification here because the module is created directly rather
            // than launched from the ribbon.
            RouteEditorModule module = new RouteEditorModule(null, user);
            window.DataContext = new MainViewModel(module);
            window.Show();
            window.WindowState = WindowState.Maximized;

        }
    }
}
