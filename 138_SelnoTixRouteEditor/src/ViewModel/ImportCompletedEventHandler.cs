/*
 * Signature for handlers notified when an import has completed.
 */
namespace SelnoTix.RouteEditor.ViewModel
{
    public delegate void ImportCompletedEventHandler(object sender, ImportCompletedEventHandlerArgs args);
}
