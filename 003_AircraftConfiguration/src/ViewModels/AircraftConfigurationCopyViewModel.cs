/*
 * Holds the state of the copy dialog. Show controls visibility, and three strings hold the
 * directory, the source name and the new name. Each setter raises a change notification for its
 * property. CopyCommand has no behaviour of its own and is supplied through its setter.
 * CancelCommand is built lazily; it clears both names and hides the dialog, but leaves
 * AircraftDirectory as it was.
 */
using SelnoTix.UIInfrastructure.ViewModels;
using CErrorController;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;

namespace AircraftConfiguration.ViewModels
{
    public class AircraftConfigurationCopyViewModel : ASViewModelBase
    {
        /// <summary>
        /// The dialog starts hidden.
        /// </summary>
        private bool m_show = false;
        private RelayCommand m_cancelCommand;
        private RelayCommand m_CopyCommand;

        private string m_AircraftDirectory;
        private string m_OriginalAircraftName;
        private string m_NewAircraftName;
        public AircraftConfigurationCopyViewModel()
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
                // The expression overload takes the property name from the lambda, so renaming the
                // property keeps the notification in step.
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
        /// Null until a caller assigns it; the setter's notification lets a bound control pick up a
        /// command assigned later.
        /// </summary>
        public RelayCommand CopyCommand
        {
            get { return m_CopyCommand; }
            set
            {
                m_CopyCommand = value;
                RaisePropertyChanged(() => CopyCommand);
            }
        }
        /// <summary>
        /// Created on the first get and cached, so every binding gets the same command instance.
        /// </summary>
        public RelayCommand CancelCommand
        {
            get
            {
                if (this.m_cancelCommand == null)
                {
                    this.m_cancelCommand = new RelayCommand(() =>
                    {
                        this.ResetOptions();
                        this.Show = false;
                    }, () => this.CanCancel());
                }

                return this.m_cancelCommand;
            }
        }
        private bool CanCancel()
        {
            return true;
        }

        /// <summary>
        /// Only the two names are cleared; AircraftDirectory keeps its value for the next use of
        /// the dialog.
        /// </summary>
        private void ResetOptions()
        {
            OriginalAircraftName = null;
            NewAircraftName = null;
        }
    }
}
