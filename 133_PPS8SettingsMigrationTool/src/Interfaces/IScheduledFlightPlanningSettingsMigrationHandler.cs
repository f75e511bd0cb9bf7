namespace PPS8SettingsMigrationTool.Interfaces
{
    /// <summary>
    /// Marker interface so the container can inject the scheduled flight planning settings handler by type.
    /// </summary>
    public interface IScheduledFlightPlanningSettingsMigrationHandler : IMigrationHandler
    {
    }
}
