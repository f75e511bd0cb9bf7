/*
 * Opens the printer setup target named by the PrinterSettingsEndpointAddress app setting when
 * SettingCommand runs, and reports any failure both as a user warning and as a critical log entry.
 */
using SelnoTix.Utility.ASErrorHandling;
using CErrorController;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using PPS8SettingsManager.Properties;
using System;
using System.Configuration;
using System.Diagnostics;

namespace PPS8SettingsManager.ViewModels
{
    public class PrinterSettingsViewModel : ViewModelBase
    {
        public PrinterSettingsViewModel()
        {
            SettingCommand = new RelayCommand(LaunchPrinterSettings);
        }
        
        private void LaunchPrinterSettings()
        {
            try
            {
                // A missing key yields null, which makes Process.Start throw, so that case ends in
                // the catch below.
                var printerSettings = ConfigurationManager.AppSettings["PrinterSettingsEndpointAddress"];
                Process.Start(printerSettings);
            }
            catch (Exception e)
            {
                var message = "Setup Printers - " + Settings.Default.FailedToOpenSettings;
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.WARNING, message, null);
                ASLogManager.Instance.GetLogger(typeof(PrinterSettingsViewModel)).CriticalError(message, e);
            }
        }

        public RelayCommand SettingCommand
        {
            get;
            set;
        }
    }
}
