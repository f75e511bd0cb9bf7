/*
 * Event data for a finished import. It carries the chosen ImportRoutesAction and the imported
 * routes, both set once in the constructor.
 */
namespace SelnoTix.RouteEditor.ViewModel
{
    using System;

    public class ImportCompletedEventHandlerArgs : EventArgs
    {

        public ImportCompletedEventHandlerArgs(ImportRoutesAction importRoutesAction, System.Collections.Generic.IEnumerable<RouteListViewItem> importedRoutes)
        {
            this.ImportRoutesAction = importRoutesAction;
            this.ImportedRoutes = importedRoutes;
        }

        public ImportRoutesAction ImportRoutesAction { get; }

        public System.Collections.Generic.IEnumerable<RouteListViewItem> ImportedRoutes { get; }
    }
}
