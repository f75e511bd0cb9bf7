using System.Windows.Controls;

namespace SelnoTix.DataEditor.View
{
    /// <summary>
    /// The data editor module's view: one tab per table, each showing its grid.
    /// </summary>
    public partial class DataEditorView : UserControl
    {
        public DataEditorView()
        {
            InitializeComponent();
        }
    }
}
