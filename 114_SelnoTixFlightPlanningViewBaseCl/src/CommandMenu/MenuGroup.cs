/*
 * Named menu item that keeps its child menu items in an ObservableCollection, so a bound WPF view
 * is told of each add or remove. It also carries a DialogOpen command.
 */
using SelnoTix.FlightPlanningViewBaseClasses.CommandMenu;
using System.Collections.ObjectModel;

namespace SelnoTix.FlightPlanningViewBaseClasses.CommandMenu
{
    public class MenuGroup : MenuItemBase
    {
        public MenuGroup()
        {
            Items = new ObservableCollection<MenuItemBase>();
        }

        public ObservableCollection<MenuItemBase> Items { get; set; }
        public System.Windows.Input.ICommand DialogOpen { get; set; }
    }
}
