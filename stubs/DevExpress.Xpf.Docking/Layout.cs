// Stand-in for DevExpress WPF Docking (commercial, can't be had here): the dock layout manager and
// its layout groups that 112's flight view is laid out with, and the saving and restoring of a
// layout. A group stacks its items; a saved layout holds, per named group and item, its
// orientation or visibility.
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Markup;
using System.Xml.Linq;

[assembly: XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/docking", "DevExpress.Xpf.Docking")]

namespace DevExpress.Xpf.Docking
{
    /// <summary>Layout items and groups stacked in its orientation.</summary>
    public class LayoutGroup : StackPanel
    {
    }

    /// <summary>Holds the root layout group as its content.</summary>
    public class DockLayoutManager : ContentControl
    {
        public void SaveLayoutToStream(Stream stream)
        {
            var layout = new XElement("Layout",
                Descendants(this).OfType<FrameworkElement>().Where(e => !string.IsNullOrEmpty(e.Name) && (e is LayoutGroup || e is BaseLayoutItem))
                    .Select(e => new XElement("Item",
                        new XAttribute("Name", e.Name),
                        new XAttribute("Visibility", e.Visibility),
                        e is LayoutGroup group ? new XAttribute("Orientation", group.Orientation) : null)));
            layout.Save(stream);
        }

        public void RestoreLayoutFromStream(Stream stream)
        {
            XElement layout = XElement.Load(stream);
            foreach (XElement item in layout.Elements("Item"))
            {
                var element = Descendants(this).OfType<FrameworkElement>().FirstOrDefault(e => e.Name == (string)item.Attribute("Name"));
                if (element == null)
                    continue;
                element.Visibility = (Visibility)System.Enum.Parse(typeof(Visibility), (string)item.Attribute("Visibility"));
                if (element is LayoutGroup group && item.Attribute("Orientation") != null)
                    group.Orientation = (Orientation)System.Enum.Parse(typeof(Orientation), (string)item.Attribute("Orientation"));
            }
        }

        private static System.Collections.Generic.IEnumerable<DependencyObject> Descendants(DependencyObject parent)
        {
            foreach (object child in LogicalTreeHelper.GetChildren(parent))
            {
                if (child is DependencyObject element)
                {
                    yield return element;
                    foreach (DependencyObject descendant in Descendants(element))
                        yield return descendant;
                }
            }
        }
    }
}
