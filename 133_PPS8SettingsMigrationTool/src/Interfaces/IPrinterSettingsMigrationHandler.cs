namespace PPS8SettingsMigrationTool.Interfaces
{
    /// <summary>
    /// Marker interface so the container can inject the printer settings handler by type.
    /// </summary>
    public interface IPrinterSettingsMigrationHandler : IMigrationHandler
    {
    }
}
