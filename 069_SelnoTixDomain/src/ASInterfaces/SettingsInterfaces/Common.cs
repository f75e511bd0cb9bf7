/*
 * Defines settings enums whose Description attributes give display text. AutoLogInSettings has
 * three described choices followed by Fastfuel, ASSelect and None, which carry no Description.
 */
using System.ComponentModel;

namespace SelnoTix.Domain.ASInterfaces.SettingsInterfaces
{
    /// <summary>
    /// Members take implicit values from zero, so reordering them changes their numbers.
    /// </summary>
    public enum HiddenVisibleSettings
    {
        [Description("Hidden")]
        Hidden,
        [Description("Visible")]
        Visible
    }

    public enum HiddenVisibleEditableSettings
    {
        [Description("Hidden")]
        Hidden,
        [Description("Visible")]
        Visible,
        [Description("Visible and Editable")]
        VisibleAndEditable
    }

    public enum AutoLogInSettings
    {
        [Description("Allow Auto Login")]
        AllowAutoLogIn,
        [Description("No Auto Login")]
        NoAutoLogIn,
        [Description("After First Login")]
        AfterFirstLogIn,
        Fastfuel, ASSelect, None
    }
}
