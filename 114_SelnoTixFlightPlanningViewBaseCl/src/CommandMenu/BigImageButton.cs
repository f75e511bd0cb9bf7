/*
 * Menu button type that inherits Command and Image from SmallImageButton and adds no members of
 * its own.
 */
using SelnoTix.FlightPlanningViewBaseClasses.CommandMenu;

namespace SelnoTix.FlightPlanningViewBaseClasses.CommandMenu
{
    public class BigImageButton : SmallImageButton
    {
        public BigImageButton() { }
    }
}
