/*
 * Result of a cell or row check: a success flag plus the failure message, which is empty on
 * success.
 */
namespace SelnoTix.DataEditor.ViewModel.DataEditorItems
{
    public class DataEditorValidationResult
    {
        public bool IsSuccess { get; set; }
        public string ErrorMessage { get; set; }
    }
}
