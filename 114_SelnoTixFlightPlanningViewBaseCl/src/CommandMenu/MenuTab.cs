/*
 * Named menu item holding a list of MenuGroup entries that starts empty. Each group in turn holds
 * its own items.
 */
using SelnoTix.FlightPlanningViewBaseClasses.CommandMenu;
using System.Collections.Generic;

namespace SelnoTix.FlightPlanningViewBaseClasses.CommandMenu
{
    public class MenuTab : MenuItemBase
    {
        public MenuTab()
        {
            Groups = new List<MenuGroup>();
        }

        public List<MenuGroup> Groups { get; set; }

    }
}
