/*
 * Event data that hands a sequence of route list items to handlers. The sequence is stored exactly
 * as passed in, with no copy and no null check.
 */
using System;
using System.Collections.Generic;

namespace SelnoTix.RouteEditor.SearchAndReplace
{
    internal class ReplaceItemDataCollectionChangedEventArgs : EventArgs
    {
        public IEnumerable<ViewModel.RouteListViewItem> ReplaceItemList { get; }

        public ReplaceItemDataCollectionChangedEventArgs(IEnumerable<ViewModel.RouteListViewItem> replaceItemList)
        {
            ReplaceItemList = replaceItemList;
        }
    }
}
