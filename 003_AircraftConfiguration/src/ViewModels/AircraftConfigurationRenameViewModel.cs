/*
 * Holds the state of the rename dialog. Show controls visibility, and three strings hold the
 * directory, the current name and the new name. Each setter raises a change notification.
 * RenameCommand has no built-in action and is supplied by whoever sets it. CancelCommand is
 * created on first access; it clears both names and hides the dialog, leaving AircraftDirectory
 * unchanged.
 */
using SelnoTix.UIInfrastructure.ViewModels;
using CErrorController;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;

namespace AircraftConfiguration.ViewModels
{
    public class AircraftConfigurationRenameViewModel : ASViewModelBase
    {
        /// <summary>
        /// The dialog starts hidden.
        /// </summary>
        private bool m_show = false;
        private RelayCommand m_CancelCommand;
        private RelayCommand m_RenameCommand;

        private string m_AircraftDirectory;
        private string m_OriginalAircraftName;
        private string m_NewAircraftName;
        public AircraftConfigurationRenameViewModel()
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
                // The lambda form derives the property name, so renaming the property keeps
                // bindings notified.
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

        public string NewAircraftName
        {
            get { return m_NewAircraftName; }
            set
            {
                m_NewAircraftName = value;
                RaisePropertyChanged(() => NewAircraftName);
            }
        }

        /// <summary>
        /// Null until a caller assigns it; the setter raises a notification so a bound button
        /// updates when the command arrives.
        /// </summary>
        public RelayCommand RenameCommand
        {
            get { return m_RenameCommand; }
            set
            {
                m_RenameCommand = value;
                RaisePropertyChanged(() => RenameCommand);
            }
        }

        /// <summary>
        /// Built once on first read and reused after that.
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
        /// Always true, so cancel is always available.
        /// </summary>
        private bool CanCancel()
        {
            return true;
        }

        /// <summary>
        /// AircraftDirectory is not reset here.
        /// </summary>
        private void ResetOptions()
        {
            OriginalAircraftName = null;
            NewAircraftName = null;
        }
    }
}
