/*
 * Pairs one Settings value with a flag recording whether it was migrated.
 */
namespace PPS8SettingsMigrationTool
{
    public class SettingToMigrate
    {
        public bool HasBeenMigrated { get; set; }

        public Settings Setting { get; set; }
    }
}
