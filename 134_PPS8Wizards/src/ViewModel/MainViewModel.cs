/*
 * Builds the wizard's page list and welcome title from an XML configuration file and exposes them,
 * plus a finish command, for binding. The constructors pass a path to InitializeWizard, which asks
 * XmlWizardFactory for the pages and title. On any failure it logs the error, tells the user, and
 * retries with WizardConfiguration.xml. FinishCommand runs Finish, which commits pending user
 * account changes through UserAccountContext after a confirmation and then raises Finished for
 * whoever hosts the wizard.
 */
using SelnoTix.Utility.ASErrorHandling;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using GalaSoft.MvvmLight.Ioc;
using CommonServiceLocator;
using PPS8Wizards.ViewModel.Interfaces;
using PPS8Wizards.ViewModel.WizardPages;
using PPS8Wizards.ViewModel.XmlConfiguration;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Windows.Forms;

namespace PPS8Wizards.ViewModel
{
    public class MainViewModel : ViewModelBase
    {
        /// <summary>
        /// Filled by the factory through an out argument, so its setter is bypassed during
        /// initialization.
        /// </summary>
        string m_WelcomeTitle;
        ObservableCollection<MVVMWizard.WizardPageViewModelBase> m_WizardPages;
        RelayCommand finishCommand;

        #region Events

        public event EventHandler Finished;

        #endregion

        #region Constructor

        /// <summary>
        /// SimpleIoc needs this attribute to pick between several constructors, so instances built
        /// by the container load WizardConfiguration.xml.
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

        #endregion

        #region Event Raising

        protected virtual void OnFinished(EventArgs e)
        {
            if (Finished != null)
                Finished(this, e);
        }

        #endregion

        #region Properties

        public ObservableCollection<MVVMWizard.WizardPageViewModelBase> WizardPages
        {
            get { return m_WizardPages; }
            set 
            { 
                m_WizardPages = value;
                RaisePropertyChanged(() => WizardPages);
            }
        }

        public string WelcomeTitle
        {
            get { return m_WelcomeTitle; }
            set
            {
                m_WelcomeTitle = value;
                RaisePropertyChanged(() => WelcomeTitle);
            }
        }

        public RelayCommand FinishCommand
        {
            get
            {
                return finishCommand;
            }
        }

        #endregion

        #region Methods

        private void InitializeWizard(string wizardConfigPath)
        {
            try
            {
                // GeneratePages writes the title straight into the field, and the change for it is
                // raised once at the end of this method.
                IEnumerable<MVVMWizard.WizardPageViewModelBase> wizardPages = new XmlWizardFactory(wizardConfigPath).GeneratePages(out m_WelcomeTitle);
                WizardPages = new ObservableCollection<MVVMWizard.WizardPageViewModelBase>(wizardPages);
            }
            catch (Exception ex)
            {
                string errorMessage = "An error occurred, when trying to initialize the Wizards with the following config: " + wizardConfigPath+ "\nThe Wizards will now attempt to use the default config file: WizardConfiguration.xml";

                ASLogManager.Instance.GetLogger(typeof(MainViewModel)).CriticalError("InitializeWizard", ex);
                System.Windows.Forms.MessageBox.Show(errorMessage, "Unable to initialize PPS8Wizards", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
                // Second attempt with the default file; if this also throws, only a stop message
                // is shown and WizardPages is not assigned.
                try
                {
                    IEnumerable<MVVMWizard.WizardPageViewModelBase> wizardPages = new XmlWizardFactory("WizardConfiguration.xml").GeneratePages(out m_WelcomeTitle);
                    WizardPages = new ObservableCollection<MVVMWizard.WizardPageViewModelBase>(wizardPages);
                }
                catch(Exception)
                {
                    System.Windows.Forms.MessageBox.Show("An error occurred, when trying to initialize the Wizards with the following config: " + wizardConfigPath, "Unable to initialize PPS8Wizards", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Stop);
                }
            }

            // Created after both attempts so the command exists even when no pages could be
            // loaded.
            finishCommand = new RelayCommand(() => Finish());
            // Needed because the title went into the field rather than the property, so bindings
            // would otherwise not see it.
            RaisePropertyChanged(() => WelcomeTitle);
        }

        private void Finish()
        {
            // When changes are already committed the wizard finishes without asking; otherwise a
            // No answer leaves it open and raises nothing.
            if (!UserAccountContext.Instance.HasCommittedChanges)
            {
                if (MessageBox.Show("Are you certain, you would like to commit the changes?", "Confirmation", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                {
                    UserAccountContext.Instance.CommitChanges(UserAccountContext.CommitChangeType.Default);
                    OnFinished(EventArgs.Empty);
                }
            }
            else
            {
                OnFinished(EventArgs.Empty);
            }
        }

        #endregion
    }
}
