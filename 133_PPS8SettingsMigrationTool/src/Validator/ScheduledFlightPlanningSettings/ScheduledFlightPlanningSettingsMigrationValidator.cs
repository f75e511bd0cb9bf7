/*
 * Decides whether an account's scheduled flight planning settings already exist on the
 * configuration Web API, using "/api/pps/scheduledflightplanning". Options come from the account's
 * first user through the base class, and the load runs synchronously. Validate turns any exception
 * into a failed result with the message and full error text, after logging a warning.
 */
using System;
using System.Threading.Tasks;
using SelnoTix.Business.Configuration.Providers.WebAPISettingsProvider;
using SelnoTix.Configuration.Contracts;
using SelnoTix.Configuration.Contracts.PPS.Printer;
using SelnoTix.Configuration.Contracts.PPS.ScheduledFlightPlanning;
using SelnoTix.Utility.ASErrorHandling;
using PPS8SettingsMigrationTool.Interfaces;

namespace PPS8SettingsMigrationTool.Validator.ScheduledFlightPlanningSettings
{
    public class ScheduledFlightPlanningSettingsMigrationValidator: SettingsMigrationValidator, IScheduledFlightPlanningSettingsMigrationValidator
    {
        /// <summary>
        /// On failure, HasSettingBeenMigrated stays false and IsSuccess is false, so callers should
        /// check IsSuccess before trusting the migrated flag.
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
                ASLogManager.Instance.GetLogger(typeof(ScheduledFlightPlanningSettingsMigrationValidator)).Warning($"Error validating account for migration: {ex}");
                result.IsSuccess = false;
                result.Message = ex.Message;
                result.Error = ex.ToString();
            }

            return result;
        }

        public override bool HasSettingBeenMigrated(AccountToMigrate account)
        {
            var retriever = GetSettingsWithEnvelopeRetriever(account);

            // Blocks the calling thread until the Web API load finishes. Exceptions come back
            // unwrapped and are caught by Validate.
            var settings = Task.Run(async () => await retriever.LoadSettings()).GetAwaiter().GetResult();

            if (settings == null)
            {
                return false;
            }

            // Unlike the printer check, any non-null envelope counts as migrated, whatever level
            // the setting was found at.
            return true;
        }

        private WebApiSettingsRetriever<ConfigurationEnvelope<ScheduledFlightPlanningSettingsContract>> GetSettingsWithEnvelopeRetriever(
            AccountToMigrate account)
        {
            var options = GetOptions(account);
            const string endpoint = "/api/pps/scheduledflightplanning";

            // The endpoint is joined to the base URL from the options when the retriever loads.
            var retriever = new WebApiSettingsRetriever<ConfigurationEnvelope<ScheduledFlightPlanningSettingsContract>>(options, endpoint, this.DataWithEnvelopeReceived);

            return retriever;
        }

        private void DataWithEnvelopeReceived(ConfigurationEnvelope<ScheduledFlightPlanningSettingsContract> obj)
        {
            
        }
    }
}
