using ASInterfaces.UserInterfaces;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;

namespace PPS8SettingsManager.ViewModels
{
    /// <summary>
    /// One area of an account's corporate settings: the account it edits (setting one loads that
    /// account's settings), whether they were edited, and the command that saves them.
    /// </summary>
    public abstract class CorporateAccountViewModel : ViewModelBase
    {
        private IAccount m_Account;
        private bool m_IsChanged;

        protected CorporateAccountViewModel()
        {
            SaveCommand = new RelayCommand(Save, () => IsChanged && Account != null);
        }

        public IAccount Account
        {
            get { return m_Account; }
            set
            {
                m_Account = value;
                if (value != null)
                {
                    AccountChanged();
                }
                IsChanged = false;
            }
        }

        public bool IsChanged
        {
            get { return m_IsChanged; }
            set
            {
                m_IsChanged = value;
                RaisePropertyChanged(() => IsChanged);
                SaveCommand.RaiseCanExecuteChanged();
            }
        }

        public RelayCommand SaveCommand { get; }

        public abstract string DivisionName { get; }

        internal abstract void AccountChanged();

        internal abstract void SaveData();

        private void Save()
        {
            SaveData();
            IsChanged = false;
        }
    }
}
