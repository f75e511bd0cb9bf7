/*
 * Base for cell validators: subclasses implement Validate on the cell text and build their answers
 * with two helpers, where success carries an empty message and failure carries the given one.
 */
using SelnoTix.DataEditor.DataReader;
using SelnoTix.DataEditor.ViewModel.DataEditorItems;

namespace SelnoTix.DataEditor.ViewModel.Validation
{
    public abstract class DataEditorValidationRule
    {
        public abstract DataEditorValidationResult Validate(string value);

        protected DataEditorValidationResult CreateSuccessfulValidationResult()
        {
            return new DataEditorValidationResult()
            {
                IsSuccess = true,
                ErrorMessage = string.Empty
            };
        }

        protected DataEditorValidationResult CreateErrorValidationResult(string message)
        {
            return new DataEditorValidationResult()
            {
                IsSuccess = false,
                ErrorMessage = message
            };
        }
    }
}
