/*
 * A progress item with no percentage, carrying only the base item's name, text and module id.
 */
using System;

namespace SelnoTix.UIUtilities.ASMultiProgressBar
{
    public class ASIndeterminateProgressItem : ASProgressItem
    {
        public ASIndeterminateProgressItem(string loadingItemName, string loadingText, Guid moduleId) : base(loadingItemName, loadingText, moduleId)
        {
        }
    }
}
