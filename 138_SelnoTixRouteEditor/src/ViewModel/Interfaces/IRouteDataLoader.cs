/*
 * Contract for a source that supplies stored route records as a sequence.
 */
using System.Collections.Generic;
using SelnoTix.StoredRoutesFoundation;

namespace SelnoTix.RouteEditor.ViewModel.Interfaces
{
    internal interface IRouteDataLoader
    {
        IEnumerable<clsStoredRoute> LoadRoutes();
    }
}
