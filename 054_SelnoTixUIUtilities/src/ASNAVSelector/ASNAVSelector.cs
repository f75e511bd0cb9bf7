using System.Windows.Controls;

namespace SelnoTix.UIUtilities.ASNAVSelector
{
    /// <summary>
    /// The NAV point picker of the in-flight reclearance dialog: a combo box of NAVDisplayItems.
    /// </summary>
    public class ASNAVSelector : ComboBox
    {
    }
}
