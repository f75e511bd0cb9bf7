/*
 * Reads a user's legacy settings as an untyped object that callers cast.
 */
using ASInterfaces.UserInterfaces;

namespace PPS8SettingsMigrationTool.Interfaces
{
    public interface ILegacySettingsDataReader
    {
        object ReadData(IUser user);
    }
}
