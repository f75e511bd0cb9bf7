/*
 * Base of MenuTab, MenuGroup, ButtonGroup and the image buttons, giving each a virtual Name and
 * DisplayName.
 */
namespace SelnoTix.FlightPlanningViewBaseClasses.CommandMenu
{
    public class MenuItemBase
    {
        public virtual string DisplayName { get; set; }
        public virtual string Name { get; set; }
    }
}
