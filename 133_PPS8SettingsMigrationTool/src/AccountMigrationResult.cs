/*
 * Holds the outcome of migrating one account: a success flag and error text.
 */
namespace PPS8SettingsMigrationTool
{
    public class AccountMigrationResult
    {
        public bool IsSuccess { get; set; }

        public string Error { get; set; }
    }
}
