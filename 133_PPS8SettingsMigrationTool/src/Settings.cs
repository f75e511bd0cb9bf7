/*
 * Names the settings groups handlers migrate; error texts print these names.
 */
namespace PPS8SettingsMigrationTool
{
    public enum Settings
    {
        PrinterSettings,
        ScheduledFlightPlanningSettings

    }
}
