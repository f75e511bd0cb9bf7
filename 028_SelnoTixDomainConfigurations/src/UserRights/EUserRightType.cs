namespace SelnoTix.Domain.Configurations.UserRights
{
    public enum EUserRightType
    {
        /// <summary>
        /// CompanySettingsAdminRights is a separate value from AdminRights.
        /// </summary>
        AdminRights, CompanySettingsAdminRights,
        // Rights that the modules ask for: the user service grants them with the administrator's rights.
        ScpuEditor, eChangeAircraftConfiguration, UR_CHG_BASE_DATA, GenericEditor, FlightLogLayout
    }
}
