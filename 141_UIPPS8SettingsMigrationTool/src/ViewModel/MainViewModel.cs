/*
 * View model behind the wizard window. It loads the page view models and the welcome title from an
 * XML config through XmlWizardFactory. If loading fails, it retries with "WizardConfiguration.xml"
 * and, if that also fails, uses an empty page list; each failure is logged and shown in a message
 * box. FinishCommand raises Finished, which the window turns into Close, and OnCurrentPageChanged
 * activates the page view model now on screen.
 */
using System;
using System.Collections.ObjectModel;
using System.Windows.Forms;
using GalaSoft.MvvmLight.Command;
using GalaSoft.MvvmLight.Ioc;
using log4net;
using MVVMWizard;
using UI.PPS8SettingsMigrationTool.Properties;
using UI.PPS8SettingsMigrationTool.ViewModel.XmlConfiguration;
using AvalonWizard;
using MessageBox = System.Windows.Forms.MessageBox;

namespace UI.PPS8SettingsMigrationTool.ViewModel
{
    public class MainViewModel : BaseViewModel
    {
        public event EventHandler Finished;
        public ObservableCollection<WizardPageViewModelBase> WizardPages
        {
            get; set;
        }

        /// <summary>
        /// GeneratePages fills this field directly through its out parameter, which a property
        /// could not receive; that is why WelcomeTitle wraps a field.
        /// </summary>
        private string m_WelcomeTitle;

        /// <summary>
        /// SimpleIoc uses this parameterless constructor when ViewModelLocator resolves
        /// MainViewModel, so that instance always reads the default config file.
        /// </summary>
        [PreferredConstructor]
        public MainViewModel()
        {
            InitializeWizard("WizardConfiguration.xml");
        }

        public MainViewModel(string wizardConfigPath)
        {
            InitializeWizard(wizardConfigPath);
        }

        protected virtual void OnFinished(EventArgs e)
        {
            Finished?.Invoke(this, e);
        }

        public string WelcomeTitle
        {
            get { return m_WelcomeTitle; }
            set { m_WelcomeTitle = value; }
        }

        public RelayCommand FinishCommand { get; private set; }

        private void InitializeWizard(string wizardConfigPath)
        {
            try
            {
                var factory = new XmlWizardFactory(wizardConfigPath);
                var pages = factory.GeneratePages(out m_WelcomeTitle);
                WizardPages = new ObservableCollection<WizardPageViewModelBase>(pages);
            }
            catch (Exception exception)
            {
                // The message names the path that failed and announces the retry with the default
                // file.
                string errorMessage = string.Format(
                    "An error occurred, when trying to initialize the Wizards with the following config: {0}\n" + 
                    "The Wizards will now attempt to use the default config file: WizardConfiguration.xml",
                    wizardConfigPath
                );
                ILog logger = LogManager.GetLogger(typeof(MainViewModel));
                logger.Error("InitializeWizard", exception);
                MessageBox.Show(errorMessage, "Unable to initialize PPS8Wizards", MessageBoxButtons.OK, MessageBoxIcon.Error);
                // If the requested path was already "WizardConfiguration.xml", this retries the
                // same file.
                try
                {
                    var factory = new XmlWizardFactory("WizardConfiguration.xml");
                    var pages = factory.GeneratePages(out m_WelcomeTitle);
                    WizardPages = new ObservableCollection<WizardPageViewModelBase>(pages);
                }
                catch(Exception fallbackException)
                {
                    logger.Error("InitializeWizard", fallbackException);
                    // An empty collection keeps WizardPages non-null, so the loop in
                    // OnCurrentPageChanged and the lookup in the window's Prepare still run
                    // without pages.
                    WizardPages = new ObservableCollection<WizardPageViewModelBase>();
                    errorMessage = string.Format(
                        "An error occurred, when trying to initialize the Wizards with the following config: {0}",
                        wizardConfigPath
                    );
                    MessageBox.Show(errorMessage, "Unable to initialize PPS8Wizards", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            }
            // The command is created after every branch above, so it exists even when no pages
            // loaded.
            FinishCommand = new RelayCommand(Finish);
        }

        private void Finish()
        {
            OnFinished(EventArgs.Empty);
        }

        public void OnCurrentPageChanged(object sender, CurrentPageChangedEventArgs currentPageChangedEventArgs)
        {
            WizardPage newPage = currentPageChangedEventArgs.NewPage;
            object viewModel = newPage.DataContext;
            // Pages are matched by reference. Only the view model instance that is the new page's
            // DataContext is activated, and the others are left untouched.
            foreach (WizardPageViewModelBase pageViewModel in WizardPages)
            {
                if (pageViewModel == viewModel)
                {
                    pageViewModel.Activate();
                }
            }
        }
    }
}
