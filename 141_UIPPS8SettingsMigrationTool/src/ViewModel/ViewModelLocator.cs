/*
 * Lookup point for view models from XAML. The constructor points the common service locator at
 * MVVM Light's default SimpleIoc container and registers the main and welcome view models. Each
 * property then resolves its view model from that same container through the service locator.
 */
using GalaSoft.MvvmLight.Ioc;
using CommonServiceLocator;
using UI.PPS8SettingsMigrationTool.ViewModel.WizardPages;

namespace UI.PPS8SettingsMigrationTool.ViewModel
{
    public class ViewModelLocator
    {
        public ViewModelLocator()
        {
            // The locator provider must be set before any property below calls
            // ServiceLocator.Current.
            ServiceLocator.SetLocatorProvider(() => SimpleIoc.Default);

            SimpleIoc.Default.Register<MainViewModel>();
            SimpleIoc.Default.Register<WelcomePageViewModel>();
        }

        public MainViewModel Main
        {
            get
            {
                return ServiceLocator.Current.GetInstance<MainViewModel>();
            }
        }

        public WelcomePageViewModel WelcomePage
        {
            get
            {
                return ServiceLocator.Current.GetInstance<WelcomePageViewModel>();
            }
        }

        public PreparationPageViewModel PreparationPage
        {
            get
            {
                return ServiceLocator.Current.GetInstance<PreparationPageViewModel>();
            }
        }

        public static void Cleanup()
        {
        }
    }
}
