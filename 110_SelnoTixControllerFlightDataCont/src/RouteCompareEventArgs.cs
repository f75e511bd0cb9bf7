/*
 * Carries one Guid to event handlers; the public setter lets it be replaced after construction.
 */
using System;

namespace SelnoTix.Controller.FlightDataController
{
    public class RouteCompareEventArgs : EventArgs
    {
        public RouteCompareEventArgs(Guid guid)
        {
            this.Guid = guid;
        }

        public Guid Guid { get; set; }
    }
}
