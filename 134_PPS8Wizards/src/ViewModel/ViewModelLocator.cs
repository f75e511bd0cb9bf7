/*
 * Registers each page view model and the main view model with the MvvmLight SimpleIoc container
 * and exposes each one as a property for XAML bindings. The constructor also makes SimpleIoc the
 * provider behind ServiceLocator, so it must run before any property is read. Each getter then
 * resolves its type through ServiceLocator.Current.
 */
using CommonServiceLocator;
using GalaSoft.MvvmLight.Ioc;
using PPS8Wizards.ViewModel.WizardPages;

namespace PPS8Wizards.ViewModel
{
    public class ViewModelLocator
    {
        public ViewModelLocator()
        {
            ServiceLocator.SetLocatorProvider(() => SimpleIoc.Default);
            SimpleIoc.Default.Register<ExitPageViewModel>();
            SimpleIoc.Default.Register<ConfirmationPageViewModel>();
            SimpleIoc.Default.Register<ConfigureSharedDataPathViewModel>();
            SimpleIoc.Default.Register<CreateAccountPageViewModel>();
            SimpleIoc.Default.Register<CreateUserPageViewModel>();
            SimpleIoc.Default.Register<WelcomePageViewModel>();
            // Resolving MainViewModel runs its preferred constructor, which loads
            // WizardConfiguration.xml, so the first read of Main pays for parsing the
            // configuration.
            SimpleIoc.Default.Register<MainViewModel>();
            SimpleIoc.Default.Register<CreateUserAccountPageViewModel>();
            SimpleIoc.Default.Register<ExitUserAccountPageViewModel>();
        }

        public MainViewModel Main
        {
            get
            {
                // SimpleIoc returns the same default instance on every call, so all bindings share
                // one MainViewModel.
                return ServiceLocator.Current.GetInstance<MainViewModel>();
            }
        }

        public CreateUserPageViewModel CreateUserPage
        {
            get
            {
                return ServiceLocator.Current.GetInstance<CreateUserPageViewModel>();
            }
        }

        public WelcomePageViewModel WelcomePage
        {
            get
            {
                // Page view models served here are container instances, separate from the ones
                // XmlWizardFactory creates with new for MainViewModel.WizardPages.
                return ServiceLocator.Current.GetInstance<WelcomePageViewModel>();
            }
        }

        public CreateAccountPageViewModel CreateAccountPage
        {
            get
            {
                return ServiceLocator.Current.GetInstance<CreateAccountPageViewModel>();
            }
        }

        /// <summary>
        /// Named after the factory key SharedDataPathPage rather than the class it returns.
        /// </summary>
        public ConfigureSharedDataPathViewModel SharedDataPathPage
        {
            get
            {
                return ServiceLocator.Current.GetInstance<ConfigureSharedDataPathViewModel>();
            }
        }

        public ConfirmationPageViewModel ConfirmationPage
        {
            get
            {
                return ServiceLocator.Current.GetInstance<ConfirmationPageViewModel>();
            }
        }

        public ExitPageViewModel ExitPage
        {
            get
            {
                return ServiceLocator.Current.GetInstance<ExitPageViewModel>();
            }
        }
        public CreateUserAccountPageViewModel CreateUserAccountPage
        {
            get
            {
                return ServiceLocator.Current.GetInstance<CreateUserAccountPageViewModel>();
            }
        }

        public ExitUserAccountPageViewModel ExitUserAccountPage
        {
            get
            {
                return ServiceLocator.Current.GetInstance<ExitUserAccountPageViewModel>();
            }
        }

        public static void Cleanup()
        {
            
        }
    }
}
