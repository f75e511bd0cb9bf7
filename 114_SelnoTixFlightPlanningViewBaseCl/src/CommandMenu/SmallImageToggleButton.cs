/*
 * A type deriving from SmallImageButton whose only member is a constructor calling the base.
 */
using System.Windows.Controls.Primitives;

namespace SelnoTix.FlightPlanningViewBaseClasses.CommandMenu
{
    public class SmallImageToggleButton : SmallImageButton
    {
        public SmallImageToggleButton()
            : base()
        {
        }
    }
}
