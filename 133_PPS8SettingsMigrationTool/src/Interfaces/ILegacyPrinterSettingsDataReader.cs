/*
 * Adds no members, so printer readers can be injected as a distinct type.
 */
using SelnoTix.Configuration.Contracts.PPS.Printer;
using ASInterfaces.UserInterfaces;

namespace PPS8SettingsMigrationTool.Interfaces
{
    public interface ILegacyPrinterSettingsDataReader : ILegacySettingsDataReader
    {
    }
}
