/*
 * Separators for lists, each carrying its character in a Description attribute: a comma or a
 * space.
 */
using System.ComponentModel;

namespace SelnoTix.DataEditor.ViewModel.Validation
{
    public enum ListSeparators
    {
        [Description(",")]
        CommaSeparator,
        [Description(" ")]
        SpaceSeparator,
    }
}
