/*
 * Signature for handlers told that an import or export specification was added.
 */
namespace SelnoTix.RouteEditor.ViewModel
{
    public delegate void ImportExportSpecificationAddedEventHandler(object sender, ImportExportSpecificationAddedEventArgs args);
}
