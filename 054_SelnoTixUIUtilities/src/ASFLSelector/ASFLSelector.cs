using System.Windows.Controls;

namespace SelnoTix.UIUtilities.ASFLSelector
{
    /// <summary>
    /// The flight-level picker: a combo box of flight levels (the required-field rule checks its
    /// selected item).
    /// </summary>
    public class ASFLSelector : ComboBox
    {
    }
}
