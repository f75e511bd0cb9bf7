namespace UploadDocuments.ViewModel.Validator
{
    /// <summary>
    /// A helper class containing the result of a validation
    /// </summary>
    class UploadValidationResult
    {
        /// <summary>
        /// Was the validation successful or not?
        /// </summary>
        public bool IsSuccess { get; set; }

        /// <summary>
        /// If it was not successful - this parameter holds the error message
        /// </summary>
        public string ErrorMessage { get; set; }
    }
}
