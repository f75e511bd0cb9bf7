/*
 * Defines a FlightWatch column with a name, property name and description, and holds two column
 * sequences, one for the collapsed list and one for the expanded list.
 */
using System.Collections.Generic;

namespace SelnoTix.Configuration.Contracts.FlightWatch.UiSettings
{
    /// <summary>
    /// A file that imports both this namespace and the AirportWatch UiSettings namespace must
    /// qualify this name, because both define a FlightListColumn.
    /// </summary>
    public class FlightListColumn
    {
        public string Name { get;set; }
        public string PropertyName { get; set; }
        public string Description { get; set; }
    }

    public class FlightListsColumns
    {
        public IEnumerable<FlightListColumn> CollapsedListColumns { get; set; }
        public IEnumerable<FlightListColumn> ExpandedListColumns { get; set; }
    }
}
