using System.Configuration;

namespace SelnoTix.Foundation.Legacy.UserAirports.My
{
    /// <summary>
    /// The project's My.Settings class; the project keeps no settings of its own.
    /// </summary>
    internal sealed class MySettings : ApplicationSettingsBase
    {
        private static readonly MySettings s_Default = (MySettings)Synchronized(new MySettings());

        internal static MySettings Default
        {
            get { return s_Default; }
        }
    }
}
