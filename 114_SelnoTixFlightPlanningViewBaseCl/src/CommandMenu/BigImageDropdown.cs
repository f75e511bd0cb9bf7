/*
 * Menu button with its own Command and Image that also holds a list of SmallImageButton entries.
 * The list starts empty, so entries can be added straight away.
 */
using SelnoTix.FlightPlanningViewBaseClasses.CommandMenu;
using System.Collections.Generic;

namespace SelnoTix.FlightPlanningViewBaseClasses.CommandMenu
{
    public class BigImageDropdown : SmallImageButton
    {
        public BigImageDropdown()
        {
            DropDownList = new List<SmallImageButton>();
        }

        public List<SmallImageButton> DropDownList { get; set; }


    }
}
