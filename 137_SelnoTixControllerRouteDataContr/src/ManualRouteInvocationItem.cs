/*
 * Pairs a display description with an action to run on invocation.
 */
using System;

namespace SelnoTix.Controller.RouteDataController
{
    public class ManualRouteInvocationItem
    {
        public string Description { get; set; }

        public Action InvocationDelegate { get; set; }
    }
}
