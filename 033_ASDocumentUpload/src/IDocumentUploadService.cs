using ASDocumentUpload.Entity;
using System.Collections.Generic;
using System.ServiceModel;

namespace ASDocumentUpload
{
    /// <summary>
    /// The interface for the document uploading to the server
    /// </summary>
    [ServiceContract]
    public interface IDocumentUploadService
    {
        /// <summary>
        /// Gets the state for the customer
        /// </summary>
        /// <param name="username">The username of the user</param>
        /// <param name="password">The password of the user</param>
        /// <returns>The state of the user</returns>
        [OperationContract]
        EDocumentCustomerState GetCustomerState(string username, string password);

        /// <summary>
        /// Get the uploaded documents
        /// </summary>
        /// <param name="username">The username of the user</param>
        /// <param name="password">The password of the user</param>
        /// <returns>The list of uploaded documents</returns>
        [OperationContract]
        List<EUploadedDocument> GetUploadedDocuments(string username, string password);

        /// <summary>
        /// Uploads a document by manual type
        /// </summary>
        /// <param name="username">The username of the user</param>
        /// <param name="password">The password of the user</param>
        /// <param name="uploadType">The type of upload</param>
        /// <param name="metaData">The metadata of hte upload</param>
        /// <param name="documentData">The document data</param>
        [OperationContract]
        void UploadLocalDocument(string username, string password, EDocumentUploadType uploadType, EUploadedDocument metaData, byte[] documentData);

        /// <summary>
        /// Uploads a document by standard
        /// </summary>
        /// <param name="username">The username of the user</param>
        /// <param name="password">The password of the user</param>
        /// <param name="uploadType">The type of upload</param>
        /// <param name="metaData">The metadata of hte upload</param>
        [OperationContract]
        void UploadStandardDocument(string username, string password, EDocumentUploadType uploadType, EUploadedDocument metaData);

        /// <summary>
        /// Deletes a document
        /// </summary>
        /// <param name="username">The username of the user</param>
        /// <param name="password">The password of the user</param>
        /// <param name="guid">The guid of the document to delete</param>
        [OperationContract]
        void DeleteDocument(string username, string password, string guid);

        /// <summary>
        /// Gets the standard documents
        /// </summary>
        /// <returns>The descriptions of the standard documents</returns>
        [OperationContract]
        List<string> GetStandardDocuments();

        /// <summary>
        /// Gets the potential recipients for upload type based standard documents
        /// </summary>
        /// <param name="username">The username of the user</param>
        /// <param name="password">The password of the user</param>
        /// <param name="type">The selectable type</param>
        /// <returns>The list of potential recipients</returns>
        [OperationContract]
        List<EDocumentRecipient> GetPotentialRecipients(string username, string password, EDocumentUploadTypeSelectable type);
    }
}
