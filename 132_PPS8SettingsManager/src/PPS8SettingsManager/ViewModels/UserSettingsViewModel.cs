/*
 * Exposes the info/warning banner timeout from the application settings for editing and saves the
 * user-specific settings on command. The setter writes straight into ApplicationSettings. Any
 * PropertyChanged sets hasAnythingChanged, which serves as the save command's CanExecute, and a
 * successful save clears it again. Save failures are reported through CInfoErrorController and
 * logged rather than rethrown.
 */
using SelnoTix.Utility.ASErrorHandling;
using CErrorController;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using System;
using System.ComponentModel;

namespace PPS8SettingsManager.ViewModels
{
    public class UserSettingsViewModel : ViewModelBase
    {
        /// <summary>
        /// Starts false, so Save stays disabled until a property changes. It remains true after a
        /// failed save, so the user can retry.
        /// </summary>
        private bool hasAnythingChanged = false;
        private ASLog s_log = ASLogManager.Instance.GetLogger(typeof(UserSettingsViewModel));
        public UserSettingsViewModel()
        {
            SaveCommand = new RelayCommand(SaveUserSpecificSettings, () => hasAnythingChanged);

            this.PropertyChanged += (object o, PropertyChangedEventArgs e) =>
            {
                hasAnythingChanged = true;
                SaveCommand.RaiseCanExecuteChanged();
            };

        }

        /// <summary>
        /// The getter normalizes the stored value: 0 reads as 10, and a negative value such as -5
        /// reads as 0. The setter stores whatever value it receives unchanged.
        /// </summary>
        public int InfoWarningBannerAutoTimeoutSeconds
        {
            get
            {
                int value = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.InfoWarningBannerAutoTimeoutSeconds;
                if (value == 0)
                {
                    value = 10;
                }
                if (value < 0)
                {
                    value = 0;
                }
                return value;
            }
            set
            {
                ASConfiguration.EApplication.GenericInstance.ApplicationSettings.InfoWarningBannerAutoTimeoutSeconds = value;
                RaisePropertyChanged(() => InfoWarningBannerAutoTimeoutSeconds);
            }
        }
        private void SaveUserSpecificSettings()
        {
            try
            {
                // Validate the values before saving
                // Just correct the invalid values so not reported
                if (ASConfiguration.EApplication.GenericInstance.ApplicationSettings.InfoWarningBannerAutoTimeoutSeconds == 0)
                {
                    // Only zero is replaced here; a negative value is saved as stored, even though
                    // the getter shows it as 0.
                    ASConfiguration.EApplication.GenericInstance.ApplicationSettings.InfoWarningBannerAutoTimeoutSeconds = 10;
                }

                ASConfiguration.EApplication.GenericInstance.ApplicationSettings.SaveUserSpecificSettings();
                hasAnythingChanged = false;
                // Clearing the flag and re-raising CanExecuteChanged disables Save until the next
                // edit.
                SaveCommand.RaiseCanExecuteChanged();
                // Information message to let user know Save successful
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Message, "User Specific Settings " + Properties.Settings.Default.SETTINGS_SAVED);
            }
            catch (System.Security.SecurityException ex)
            {
                // Security and access-denied failures share the same registry warning and are
                // logged as warnings, while any other exception gets a different message and is
                // logged as critical.
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning, "User Specific Settings: " + Properties.Settings.Default.SECURITY_ERROR_CANNOT_SAVE_SETTINGS_TO_REGISTRY);
                s_log.Warning("Security error during save",ex);
            }
            catch (System.UnauthorizedAccessException ex)
            {
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning, "User Specific Settings: " + Properties.Settings.Default.SECURITY_ERROR_CANNOT_SAVE_SETTINGS_TO_REGISTRY);
                s_log.Warning("Security error during save", ex);
            }
            catch (Exception ex)
            {
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning, "User Specific Settings: " + Properties.Settings.Default.UNRECOGNIZED_ERROR_SAVING_SETTINGS_TO_REGISTRY);
                s_log.CriticalError("Unknown error during save", ex);
            }
        }
        /// <summary>
        /// Assigned in the constructor before the PropertyChanged handler is attached, so the
        /// handler always finds it set.
        /// </summary>
        public RelayCommand SaveCommand { get; set; }
    }
}
