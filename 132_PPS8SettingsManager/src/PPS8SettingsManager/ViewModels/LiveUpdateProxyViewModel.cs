/*
 * Edits the LiveUpdate proxy and server settings. The constructor copies each value from the
 * application's LiveUpdateProxySettings object into a local field, and the bound properties change
 * only those fields. SaveChanges writes the fields back onto that same object and persists it.
 * CanSaveChanges compares each field with the stored value, and every PropertyChanged on this
 * object re-evaluates it, so Save is enabled only while something differs. The two proxy flags act
 * as a radio pair that sets the useProxy string.
 */
using ASConfiguration;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Utility.ASErrorHandling;
using CErrorController;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using PPS8SettingsManager.Properties;
using System;
using System.ComponentModel;
using System.ServiceProcess;
using System.Windows.Forms;

namespace PPS8SettingsManager.ViewModels
{
    public class LiveUpdateProxyViewModel : ViewModelBase
    {
        /// <summary>
        /// Radio pair: setting either flag to true clears the other, and together they decide
        /// useProxy.
        /// </summary>
        private bool shouldUseProxy;
        private bool shouldNotUseProxy;

        /// <summary>
        /// Form the proxy choice is stored in, "YES" or "NO"; it is written only when one of the
        /// flags is set to true.
        /// </summary>
        private string useProxy;
        private string proxyPort;
        private string proxyAddress;
        private string proxyUser;
        private string proxyPassword;
        private string downloadRootFolder;
        private string serverAddressNAV;
        private string serverAddressMET;
        private string serverAddressWX;
        private string navItemListSource;

        private RelayCommand browseDlRootFolderCommand;
        private RelayCommand saveChangesCommand;

        /// <summary>
        /// The settings object read at construction. It is both the baseline for CanSaveChanges and
        /// the object SaveChanges writes into.
        /// </summary>
        private ILiveUpdateProxySettings liveUpdateProxySettings;
        private readonly ASLog s_log = ASLogManager.Instance.GetLogger(typeof(LiveUpdateProxyViewModel));

        public LiveUpdateProxyViewModel()
        {
            browseDlRootFolderCommand = new RelayCommand(BrowseDownloadRootFolder);
            saveChangesCommand = new RelayCommand(SaveChanges, CanSaveChanges);
            liveUpdateProxySettings = EApplication.GenericInstance.ApplicationSettings.LiveUpdateProxySettings;

            // Only the exact string "YES" turns the proxy on. Any other stored value, including
            // null or "yes", selects no proxy and sets useProxy to "NO". For example, a stored ""
            // gives useProxy "NO", which differs from the stored value, so useProxyChanged is true
            // and Save starts enabled.
            if (liveUpdateProxySettings.UseProxy == "YES")
                ShouldUseProxy = true;
            else
                ShouldNotUseProxy = true;

            ProxyPort = liveUpdateProxySettings.ProxyPort;
            ProxyAddress = liveUpdateProxySettings.ProxyAddress;
            ProxyUser = liveUpdateProxySettings.ProxyUser;
            ProxyPassword = liveUpdateProxySettings.ProxyPassword;
            DownloadRootFolder = liveUpdateProxySettings.DownloadRootFolder;
            ServerAddressMET = liveUpdateProxySettings.ServerAddressMET;
            ServerAddressNAV = liveUpdateProxySettings.ServerAddressNAV;
            ServerAddressWX = liveUpdateProxySettings.ServerAddressWX;
            NavItemListSource = liveUpdateProxySettings.NavItemListSource;

            // Subscribed after the initial values are loaded, so the assignments above do not
            // raise CanExecuteChanged; from here on every property change re-evaluates
            // CanSaveChanges.
            this.PropertyChanged += LiveUpdateProxyViewModel_PropertyChanged;
        }

        private void LiveUpdateProxyViewModel_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            SaveChangesCommand.RaiseCanExecuteChanged();
        }

        public bool ShouldUseProxy
        {
            get
            {
                return shouldUseProxy;
            }

            set
            {
                shouldUseProxy = value;
                // Setting false leaves useProxy and the other flag alone. The nested
                // ShouldNotUseProxy = false stops there because its value is false, so the pair
                // does not recurse.
                if (value)
                {
                    useProxy = "YES";
                    ShouldNotUseProxy = false;
                }
                RaisePropertyChanged(() => ShouldUseProxy);
            }
        }

        public bool ShouldNotUseProxy
        {
            get
            {
                return shouldNotUseProxy;
            }

            set
            {
                shouldNotUseProxy = value;
                if (value)
                {
                    // Mirror of ShouldUseProxy: true stores "NO" and clears the other flag once.
                    useProxy = "NO";
                    ShouldUseProxy = false;
                }
                RaisePropertyChanged(() => ShouldNotUseProxy);
            }
        }

        public string ProxyAddress
        {
            get
            {
                return proxyAddress;
            }

            set
            {
                proxyAddress = value;
                RaisePropertyChanged(() => ProxyAddress);
            }
        }

        public string ProxyPort
        {
            get
            {
                return proxyPort;
            }

            set
            {
                proxyPort = value;
                RaisePropertyChanged(() => ProxyPort);
            }
        }

        public string ProxyUser
        {
            get
            {
                return proxyUser;
            }

            set
            {
                proxyUser = value;
                RaisePropertyChanged(() => ProxyUser);
            }
        }

        public string ProxyPassword
        {
            get
            {
                return proxyPassword;
            }

            set
            {
                proxyPassword = value;
                RaisePropertyChanged(() => ProxyPassword);
            }
        }

        public string DownloadRootFolder
        {
            get
            {
                return downloadRootFolder;
            }

            set
            {
                downloadRootFolder = value;
                RaisePropertyChanged(() => DownloadRootFolder);
            }
        }

        public string ServerAddressNAV
        {
            get
            {
                return serverAddressNAV;
            }

            set
            {
                serverAddressNAV = value;
                RaisePropertyChanged(() => ServerAddressNAV);
            }
        }

        public string ServerAddressMET
        {
            get
            {
                return serverAddressMET;
            }

            set
            {
                serverAddressMET = value;
                RaisePropertyChanged(() => ServerAddressMET);
            }
        }

        public string ServerAddressWX
        {
            get
            {
                return serverAddressWX;
            }

            set
            {
                serverAddressWX = value;
                RaisePropertyChanged(() => ServerAddressWX);
            }
        }

        public string NavItemListSource
        {
            get
            {
                return navItemListSource;
            }

            set
            {
                navItemListSource = value;
                RaisePropertyChanged(() => NavItemListSource);
            }
        }

        public RelayCommand SaveChangesCommand
        {
            get { return saveChangesCommand; }
        }

        public RelayCommand BrowseDlRootFolderCommand
        {
            get { return browseDlRootFolderCommand; }
        }

        private void BrowseDownloadRootFolder()
        {
            using (var folderBrowserDialog = new FolderBrowserDialog())
            {
                // The dialog opens at the current folder; a cancel or an empty selection keeps
                // DownloadRootFolder unchanged.
                folderBrowserDialog.SelectedPath = DownloadRootFolder;
                var result = folderBrowserDialog.ShowDialog();
                if (!string.IsNullOrWhiteSpace(folderBrowserDialog.SelectedPath) && result == DialogResult.OK)
                    DownloadRootFolder = folderBrowserDialog.SelectedPath;
            }
        }

        /// <summary>
        /// Copies every field onto the settings object before saving. If the save throws, the
        /// object keeps the copied values and the catch only reports the error. After a successful
        /// save, CanSaveChanges compares against the values just written and finds no difference,
        /// so RaiseCanExecuteChanged disables Save.
        /// </summary>
        private void SaveChanges()
        {
            liveUpdateProxySettings.UseProxy = useProxy;
            liveUpdateProxySettings.ProxyAddress = ProxyAddress;
            liveUpdateProxySettings.ProxyPort = ProxyPort;
            liveUpdateProxySettings.ProxyUser = ProxyUser;
            liveUpdateProxySettings.ProxyPassword = ProxyPassword;
            liveUpdateProxySettings.DownloadRootFolder = DownloadRootFolder;
            liveUpdateProxySettings.ServerAddressNAV = ServerAddressNAV;
            liveUpdateProxySettings.ServerAddressMET = ServerAddressMET;
            liveUpdateProxySettings.ServerAddressWX = ServerAddressWX;
            liveUpdateProxySettings.NavItemListSource = NavItemListSource;

            try
            {
                EApplication.GenericInstance.ApplicationSettings.SaveLiveUpdateProxySettings(liveUpdateProxySettings);
                SaveChangesCommand.RaiseCanExecuteChanged();

               

                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.INFO, "LiveUpdate Proxy Settings " + Settings.Default.SETTINGS_SAVED, null);
            }
            catch (Exception ex)
            {
                // The same text goes to the log together with the exception, and to the user as a
                // warning.
                string message = "Unable to save the LiveUpdate Proxy settings to the registry.";
                s_log.CriticalError(message, ex);                
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.WARNING, message, null);
            }
        }

        /// <summary>
        /// Compares each local value with the stored one using string equality, so null and ""
        /// count as different. Returns true if any pair differs; for example, changing only
        /// ProxyPort from "8080" to "3128" is enough to enable Save.
        /// </summary>
        private bool CanSaveChanges()
        {
            bool useProxyChanged = useProxy != liveUpdateProxySettings.UseProxy;
            bool proxyAddressChanged = ProxyAddress != liveUpdateProxySettings.ProxyAddress;
            bool proxyPortChanged = ProxyPort != liveUpdateProxySettings.ProxyPort;
            bool proxyUserChanged = ProxyUser != liveUpdateProxySettings.ProxyUser;
            bool proxyPasswordChanged = ProxyPassword != liveUpdateProxySettings.ProxyPassword;
            bool downloadRootFolderChanged = DownloadRootFolder != liveUpdateProxySettings.DownloadRootFolder;
            bool serverAddressNAVChanged = ServerAddressNAV != liveUpdateProxySettings.ServerAddressNAV;
            bool serverAddressMETChanged = ServerAddressMET != liveUpdateProxySettings.ServerAddressMET;
            bool serverAddressWXChanged = ServerAddressWX != liveUpdateProxySettings.ServerAddressWX;
            bool navItemListSourceChanged = NavItemListSource != liveUpdateProxySettings.NavItemListSource;


            return useProxyChanged
                || proxyAddressChanged
                || proxyPortChanged
                || proxyUserChanged
                || proxyPasswordChanged
                || downloadRootFolderChanged
                || serverAddressNAVChanged
                || serverAddressMETChanged
                || serverAddressWXChanged
                || serverAddressWXChanged
                || navItemListSourceChanged;
        }
    }
}
