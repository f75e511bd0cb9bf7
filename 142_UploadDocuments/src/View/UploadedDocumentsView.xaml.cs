/*
 * Code-behind for the uploaded documents grid; a double click hands the work to the
 * UploadDocumentsViewModel found in DataContext.
 */
using System.Windows.Controls;
using System.Windows.Input;
using UploadDocuments.ViewModel;

namespace UploadDocuments.View
{
    public partial class UploadedDocumentsView : UserControl
    {
        #region public

        public UploadedDocumentsView()
        {
            this.InitializeComponent();
        }

        #endregion

        #region private / protected
        /// <summary>
        /// Ignored if DataContext is not an UploadDocumentsViewModel; the mouse position is not
        /// used, so the view model alone decides what to show.
        /// </summary>
        private void RadGridView_MouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
            var viewModel = this.DataContext as UploadDocumentsViewModel;

            if ( viewModel == null )
            {
                return;
            }

            viewModel.ViewSelectedDocument();
        }
        #endregion
    }
}
