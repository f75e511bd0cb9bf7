namespace SelnoTix.Domain.Configurations.UserRights
{
    public enum EUserRightType
    {
        /// <summary>
        /// CompanySettingsAdminRights is a separate value from AdminRights.
        /// </summary>
        AdminRights, CompanySettingsAdminRights
    }
}
