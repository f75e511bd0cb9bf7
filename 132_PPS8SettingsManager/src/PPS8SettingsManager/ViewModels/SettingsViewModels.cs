/*
 * Declares two enums: a download profile scope and an SQL role kind.
 */
namespace PPS8SettingsManager.ViewModels
{
    public enum GroupDownloadUserProfiles
    {
        All,
        CurrentUser
    }

    public enum SQLRoleType
    {
        None,
        Local,
        Client,
        Server
    }
}
