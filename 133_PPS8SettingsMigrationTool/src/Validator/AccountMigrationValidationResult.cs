/*
 * Outcome of checking one account: whether the check ran, any error, and whether the setting is
 * already migrated.
 */
namespace PPS8SettingsMigrationTool.Validator
{
    public class AccountMigrationValidationResult
    {
        public bool IsSuccess { get; set; }

        public string Error { get; set; }

        public bool HasSettingBeenMigrated { get; set; }
        
        public string Message { get; set; }
    }
}
