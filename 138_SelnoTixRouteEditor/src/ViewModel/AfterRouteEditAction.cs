/*
 * Choices after a route edit: nothing, save and reload, or save as new and reload.
 */
namespace SelnoTix.RouteEditor.ViewModel
{
    public enum AfterRouteEditAction
    {
        None,
        SaveAndReload,
        SaveAsNewAndReload
    }
}
