/*
 * Carries the map rectangle that subscribers pass to SetView.
 */
namespace NavDatabaseViewer
{
    using System;
    using Telerik.Windows.Controls.Map;

    public class BestViewEventArgs : EventArgs
    {
        public LocationRect BestView { get; set; }
    }
}
