/*
 * Placeholder route point item that carries only a name: Name and Waypoint both return the
 * constructor's string, and CoordinateString is always empty.
 */
namespace SelnoTix.UIUtilities.Route
{
    public class DummyRoutePointViewItem : IRoutePointViewItem
    {
        private string m_Name;

        public string CoordinateString { get { return string.Empty; } }

        public string Name
        {
            get { return m_Name; }
        }

        public string Waypoint
        {
            get { return m_Name; }
        }

        public DummyRoutePointViewItem(string name)
        {
            m_Name = name;
        }
    }
}
