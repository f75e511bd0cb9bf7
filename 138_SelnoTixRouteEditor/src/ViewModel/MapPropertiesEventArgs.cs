/*
 * Event data carrying one flag: whether FIR borders should be shown.
 */
using System;

namespace SelnoTix.RouteEditor.ViewModel
{
    public class MapPropertiesEventArgs : EventArgs
    {
        public bool ShouldShowFIRBorders { get; set; }
    }
}
