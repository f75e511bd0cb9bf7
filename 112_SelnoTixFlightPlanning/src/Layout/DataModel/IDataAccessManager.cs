/*
 * Layout collection operations for callers, each passing back its messages through an out list of
 * feedback strings.
 */
using System.Collections.Generic;

namespace SelnoTix.FlightPlanning.Layout.DataModel
{
    public interface IDataAccessManager
    {
        ILayoutCollection GetLayoutCollection(out List<string> feedback);
        ILayout SaveLayout(string layoutName, string capturedXml, out List<string> feedback);
        bool DeleteLayout(string layoutName, out List<string> feedback);
        ILayout UpdateLayoutActivationTime(ILayout layout, out List<string> feedback);
    }
}
