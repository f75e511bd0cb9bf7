namespace PPS8SettingsMigrationTool.Interfaces
{
    /// <summary>
    /// Marker interface so the container can inject the scheduled flight planning settings validator by type.
    /// </summary>
    public interface IScheduledFlightPlanningSettingsMigrationValidator : IMigrationValidator
    {
    }
}
