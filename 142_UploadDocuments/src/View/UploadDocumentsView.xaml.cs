/*
 * Code-behind for the upload documents screen; it only loads its XAML layout.
 */
using System.Windows.Controls;

namespace UploadDocuments.View
{
    public partial class UploadDocumentsView : UserControl
    {
        #region public

        public UploadDocumentsView()
        {
            this.InitializeComponent();
        }

        #endregion

        #region private / protected
        #endregion
    }
}
