/*
 * Event data carrying a map LocationRect for the best view.
 */
using System;
using Telerik.Windows.Controls.Map;

namespace SelnoTix.RouteEditor.ViewModel
{
    public class BestViewEventArgs : EventArgs
    {
        public LocationRect BestView { get; set; }
    }
}
