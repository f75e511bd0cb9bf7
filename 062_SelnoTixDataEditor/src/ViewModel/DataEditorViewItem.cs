/*
 * Wraps an IPPS8DataSet privately and exposes only its DefaultView, typed as object.
 */
using SelnoTix.DataEditor.DataReader;

namespace SelnoTix.DataEditor.ViewModel
{
    public class DataEditorViewItem
    {
        IPPS8DataSet Pps8DataSet { get; } 
        public DataEditorViewItem(IPPS8DataSet pps8DataSet)
        {
            Pps8DataSet = pps8DataSet;
        }

        public object DefaultView => Pps8DataSet.DefaultView;

    }
}
