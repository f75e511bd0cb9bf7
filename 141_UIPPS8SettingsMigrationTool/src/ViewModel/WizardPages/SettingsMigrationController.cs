using System.Collections.ObjectModel;

namespace UI.PPS8SettingsMigrationTool.ViewModel.WizardPages
{
    /// <summary>
    /// The accounts listed for migration, shared by the wizard pages: filled by the account selection
    /// page, read by the confirmation and exit pages.
    /// </summary>
    public static class SettingsMigrationController
    {
        public static ObservableCollection<AccountToMigrateViewItem> AccountsToMigrate { get; set; } =
            new ObservableCollection<AccountToMigrateViewItem>();
    }
}
