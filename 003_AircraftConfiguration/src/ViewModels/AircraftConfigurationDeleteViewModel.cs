/*
 * Holds the state of the delete dialog. Show controls visibility, and AircraftDirectory and
 * OriginalAircraftName identify the aircraft. Each setter raises a change notification.
 * DeleteCommand is assigned from outside through its setter. CancelCommand is created on first
 * access; it clears the aircraft name and hides the dialog. AircraftDirectory is not touched by
 * cancel.
 */
using SelnoTix.UIInfrastructure.ViewModels;
using CErrorController;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using TRC_ValidationResult = System.Windows.Controls.ValidationResult;
using TRC_ValidationRule = System.Windows.Controls.ValidationRule;

namespace AircraftConfiguration.ViewModels
{
    public class AircraftConfigurationDeleteViewModel : ASViewModelBase
    {
        /// <summary>
        /// The dialog starts hidden.
        /// </summary>
        private bool m_show = false;
        private RelayCommand m_CancelCommand;
        private RelayCommand m_DeleteCommand;

        private string m_AircraftDirectory;
        private string m_OriginalAircraftName;

        public AircraftConfigurationDeleteViewModel()
        {
            Initialize();
        }

        private void Initialize()
        {
        }
        public bool Show
        {
            get { return this.m_show; }
            set
            {
                this.m_show = value;
                // The name for the notification comes from the lambda, so a property rename stays
                // consistent.
                RaisePropertyChanged(() => Show);
            }
        }

        public string AircraftDirectory
        {
            get { return m_AircraftDirectory; }
            set
            {
                m_AircraftDirectory = value;
                RaisePropertyChanged(() => AircraftDirectory);
            }
        }

        public string OriginalAircraftName
        {
            get { return m_OriginalAircraftName; }
            set
            {
                m_OriginalAircraftName = value;
                RaisePropertyChanged(() => OriginalAircraftName);
            }
        }

        /// <summary>
        /// Stays null until assigned; the notification lets bound controls see a command set after
        /// binding.
        /// </summary>
        public RelayCommand DeleteCommand
        {
            get { return m_DeleteCommand; }
            set
            {
                m_DeleteCommand = value;
                RaisePropertyChanged(() => DeleteCommand);
            }
        }

        /// <summary>
        /// Lazily created and cached, so repeated reads return one instance.
        /// </summary>
        public RelayCommand CancelCommand
        {
            get
            {
                if (this.m_CancelCommand == null)
                {
                    this.m_CancelCommand = new RelayCommand(() =>
                    {
                        this.ResetOptions();
                        this.Show = false;
                    }, () => this.CanCancel());
                }

                return this.m_CancelCommand;
            }
        }

        /// <summary>
        /// Always true, so the cancel command is never disabled.
        /// </summary>
        private bool CanCancel()
        {
            return true;
        }

        /// <summary>
        /// Only the name is cleared, so AircraftDirectory survives a cancel.
        /// </summary>
        private void ResetOptions()
        {
            OriginalAircraftName = null;
        }
    }
}
