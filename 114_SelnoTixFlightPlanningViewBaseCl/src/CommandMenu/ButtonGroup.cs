/*
 * Named menu item that holds a list of SmallImageToggleButton entries. The constructor creates the
 * list empty, so callers can add buttons without creating it first.
 */
using SelnoTix.FlightPlanningViewBaseClasses.CommandMenu;
using System.Collections.Generic;

namespace SelnoTix.FlightPlanningViewBaseClasses.CommandMenu
{
    public class ButtonGroup : MenuItemBase
    {
        public ButtonGroup()
        {
            Buttons = new List<SmallImageToggleButton>();
        }

        public List<SmallImageToggleButton> Buttons { get; set; }
    }
}
