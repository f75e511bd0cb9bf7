using System.Windows.Controls;

namespace SelnoTix.UIUtilities.ASAircraftSelector
{
    /// <summary>
    /// The aircraft picker: a combo box of the user's aircraft (the shell preloads one; the
    /// required-field rule checks its selected item).
    /// </summary>
    public class ASAircraftSelector : ComboBox
    {
    }
}
