/*
 * Builds a display label for an account from its Name and IcaoIdentifier, which the migration
 * error messages use.
 */
namespace PPS8SettingsMigrationTool.ExtensionMethods
{
    public static class AccountExtensionMethods
    {
        public static string NameAndIcaoIdentifier(this AccountToMigrate accountToMigrate)
        {
            if (accountToMigrate == null)
            {
                return string.Empty;
            }

            if (string.IsNullOrEmpty(accountToMigrate.Name) && string.IsNullOrEmpty(accountToMigrate.IcaoIdentifier))
            {
                return string.Empty;
            }

            if (string.IsNullOrEmpty(accountToMigrate.Name))
            {
                return accountToMigrate.IcaoIdentifier;
            }
            if (string.IsNullOrEmpty(accountToMigrate.IcaoIdentifier))
            {
                return accountToMigrate.Name;
            }

            // Here both parts are present, so Name "Main" with IcaoIdentifier "ABCD" gives
            // "Main-ABCD". When only one part is present, that part is returned alone.
            return accountToMigrate.Name + "-" + accountToMigrate.IcaoIdentifier;
        }
    }
}
