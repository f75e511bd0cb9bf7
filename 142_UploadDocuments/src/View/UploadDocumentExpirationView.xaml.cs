using System.Windows.Controls;
using System.Windows.Input;
using SelnoTix.UIUtilities;

namespace UploadDocuments.View
{
    public partial class UploadDocumentExpirationView : UserControl
    {
        #region public

        public UploadDocumentExpirationView()
        {
            this.InitializeComponent();
        }

        #endregion

        #region private / protected

        /// <summary>
        /// Forces the specific key to register when the user has added a character to the dropdown field.
        /// </summary>
        private void DatePicker_OnPreviewKeyDown(object sender, KeyEventArgs e)
        {
            // Only ASDatePicker senders are forwarded; any other sender is ignored and its key is
            // left to default handling.
            var picker = sender as ASDatePicker;

            if (picker == null)
            {
                return;
            }

            // Passes the key on so a typed character registers in the field.
            picker.SendKey(e);
        }
        #endregion
    }
}
