/*
 * Declares a ribbon slider class with no members.
 */
using System.Windows.Controls;

namespace Infrastructure.Ribbon
{
    public class ASRibbonSlider
    {
       
    }
}
