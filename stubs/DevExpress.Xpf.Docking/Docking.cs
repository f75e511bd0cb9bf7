// Stand-in for DevExpress WPF Docking (DevExpress.Xpf.Docking), a commercial library that can't be
// had here: the types and members that the suite uses. A tabbed group is a WPF TabControl whose tabs
// are its layout items.
using System.Collections.ObjectModel;
using System.Windows.Controls;

namespace DevExpress.Xpf.Docking
{
    /// <summary>
    /// A dockable item: a tab whose header is its Caption.
    /// </summary>
    public class BaseLayoutItem : TabItem
    {
        public object Caption
        {
            get { return Header; }
            set { Header = value; }
        }

        public bool AllowDrag { get; set; }
    }

    public class LayoutPanel : BaseLayoutItem
    {
    }

    /// <summary>
    /// Layout items shown as tabs.
    /// </summary>
    public class TabbedGroup : TabControl
    {
        public TabbedGroup()
        {
            Items = new ObservableCollection<BaseLayoutItem>();
            ItemsSource = Items;
        }

        public new ObservableCollection<BaseLayoutItem> Items { get; private set; }
    }
}
