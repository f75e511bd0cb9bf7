using System.Windows.Controls;

namespace SelnoTix.UIUtilities.ASAircraftSelector
{
    /// <summary>
    /// The aircraft picker: a list of the user's aircraft whose chosen one is SelectedItem.
    /// </summary>
    public class ASAircraftSelector : ComboBox
    {
    }
}
