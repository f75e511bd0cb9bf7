/*
 * Decides whether an account's printer settings already exist on the configuration Web API. The
 * retriever is built from the account's first user, settings are loaded from "/api/pps/printer",
 * and a setting counts as migrated only if it is stored at customer level. Validate wraps this
 * check so failures are logged and reported instead of thrown.
 */
using System;
using System.Threading.Tasks;
using SelnoTix.Business.Configuration.Providers.WebAPISettingsProvider;
using SelnoTix.Configuration.Contracts;
using SelnoTix.Configuration.Contracts.PPS.Printer;
using SelnoTix.Utility.ASErrorHandling;
using PPS8SettingsMigrationTool.Interfaces;

namespace PPS8SettingsMigrationTool.Validator.PrinterSettings
{
    public class PrinterSettingsMigrationValidator : SettingsMigrationValidator, IPrinterSettingsMigrationValidator
    {
        /// <summary>
        /// Any exception, such as an account without users or a failed load, is caught. It gives
        /// IsSuccess false, with the short message and full exception text filled in and
        /// HasSettingBeenMigrated left false.
        /// </summary>
        public override AccountMigrationValidationResult Validate(AccountToMigrate account)
        {
            var result = new AccountMigrationValidationResult();
            try
            {
                result.HasSettingBeenMigrated = HasSettingBeenMigrated(account);
                result.IsSuccess = true;
            }
            catch (Exception ex)
            {
                ASLogManager.Instance.GetLogger(typeof(PrinterSettingsMigrationValidator)).Warning($"Error validating account for migration: {ex}");
                result.IsSuccess = false;
                result.Message = ex.Message;
                result.Error = ex.ToString();
            }

            return result;
        }


        public override bool HasSettingBeenMigrated(AccountToMigrate account)
        {
            var retriever = GetSettingsWithEnvelopeRetriever(account);

            // Runs the async load on the thread pool and blocks until it ends. GetResult rethrows
            // the original exception rather than an AggregateException, so Validate sees the real
            // error.
            var settings = Task.Run(async () => await retriever.LoadSettings()).GetAwaiter().GetResult();

            if (settings == null)
            {
                return false;
            }

            // Compares the string forms of the specificity, so only customer-level settings count.
            // A setting at any other level reports false, meaning not yet migrated.
            return settings.Specificity.ToString() == ConfigurationSpecificity.Customer.ToString();
        }

        private WebApiSettingsRetriever<ConfigurationEnvelope<PrinterSettingsContract>> GetSettingsWithEnvelopeRetriever(
            AccountToMigrate account)
        {
            var options = GetOptions(account);
            const string endpoint = "/api/pps/printer";

            // The endpoint is appended to the API base URL held in the options.
            var retriever = new WebApiSettingsRetriever<ConfigurationEnvelope<PrinterSettingsContract>>(options, endpoint, this.DataWithEnvelopeReceived);

            return retriever;
        }

        private void DataWithEnvelopeReceived(ConfigurationEnvelope<PrinterSettingsContract> obj)
        {
            
        }
    }
}
