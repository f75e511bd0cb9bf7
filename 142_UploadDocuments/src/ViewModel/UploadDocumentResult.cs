/*
 * Outcome of one upload: a success flag, an optional error message and an optional uploader
 * exception.
 */
using System;

namespace UploadDocuments.ViewModel
{
    public class UploadDocumentResult
    {
        #region public

        public bool IsSuccess { get; set; }
        public string ErrorMessage { get; set; }
        public DocumentUploader.UploadDocumentException Exception { get; set; }


        #endregion
    }
}
