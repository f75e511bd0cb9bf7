/*
 * Two import modes for routes: Append or Overwrite.
 */
namespace SelnoTix.RouteEditor.ViewModel
{
    public enum ImportRoutesAction
    {
        Append,
        Overwrite
    }
}
