/*
 * Adds nothing to ASStyleSelector and inherits all of its style selection.
 */
namespace SelnoTix.UIUtilities
{
    using System.Windows;
    using System.Windows.Controls;

    public class ASTextBoxStyleSelector : ASStyleSelector
    {
        public ASTextBoxStyleSelector()
        {
        }
    }
}
