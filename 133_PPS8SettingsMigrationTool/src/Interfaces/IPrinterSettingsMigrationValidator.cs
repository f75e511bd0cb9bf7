namespace PPS8SettingsMigrationTool.Interfaces
{
    /// <summary>
    /// Marker interface so the container can inject the printer settings validator by type.
    /// </summary>
    public interface IPrinterSettingsMigrationValidator : IMigrationValidator
    {
    }
}
