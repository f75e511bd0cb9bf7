/*
 * Event data that hands one route list item to handlers, stored as passed in with no null check.
 */
using System;

namespace SelnoTix.RouteEditor.SearchAndReplace
{
    internal class SearchItemFoundEventArgs : EventArgs
    {
        public ViewModel.RouteListViewItem SearchItem { get; }

        public SearchItemFoundEventArgs(ViewModel.RouteListViewItem searchItem)
        {
            SearchItem = searchItem;
        }
    }
}
