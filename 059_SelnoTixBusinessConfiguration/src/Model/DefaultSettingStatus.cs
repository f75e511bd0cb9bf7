namespace SelnoTix.Business.Configuration.Model
{
    /// <summary>
    /// Stored value of an int feature switch: the corporate settings file writes a switch as "1" (on) or "0" (off).
    /// </summary>
    public enum DefaultSettingStatus
    {
        Off = 0,
        On = 1
    }
}
