/*
 * Event data carrying the specification that was added.
 */
using RouteImportExportUtility;

namespace SelnoTix.RouteEditor.ViewModel
{
    public class ImportExportSpecificationAddedEventArgs 
    {
        public ImportExportSpecificationBase Specification { get; set; }

    }
}
