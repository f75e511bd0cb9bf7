/*
 * Exception type for document upload failures, offering the three standard Exception constructors,
 * each forwarding to the base.
 */
using System;

namespace UploadDocuments.ViewModel.DocumentUploader
{
    public class UploadDocumentException : Exception
    {
        public UploadDocumentException() { }
        public UploadDocumentException(string message) : base(message) { }
        public UploadDocumentException(string message, Exception innerException) : base(message, innerException) { }
    }
}
