using ASDocumentUpload.Entity;

namespace ASDocumentUpload.Adapter
{
    /// <summary>
    /// Metadata for an upload
    /// </summary>
    public class MUploadRequest
    {
        /// <summary>
        /// The address of the server
        /// </summary>
        readonly string m_ServerAddress;

        /// <summary>
        /// The username to log in with
        /// </summary>
        readonly string m_Username;

        /// <summary>
        /// The password for the user to log in with
        /// </summary>
        readonly string m_Password;

        /// <summary>
        /// TYpe of upload
        /// </summary>
        readonly EDocumentUploadType m_UploadType;

        /// <summary>
        /// The metadata about the upload
        /// </summary>
        readonly EUploadedDocument m_MetaData;

        /// <summary>
        /// The document data to upload
        /// </summary>
        readonly byte[] m_DocumentData;
        /// <summary>
        /// The upload type
        /// </summary>
        public EDocumentUploadType UploadType { get { return m_UploadType; } }

        /// <summary>
        /// The metadata for the upload
        /// </summary>
        public EUploadedDocument MetaData { get { return m_MetaData; } }

        /// <summary>
        /// The document data to upload
        /// </summary>
        public byte[] DocumentData { get { return m_DocumentData; } }

        /// <summary>
        /// The address of the ASServer
        /// </summary>
        public string ServerAddress { get { return m_ServerAddress; } }

        /// <summary>
        /// The username to log in with
        /// </summary>
        public string Username { get { return m_Username; } }

        /// <summary>
        /// The password for the user to log in with
        /// </summary>
        public string Password { get { return m_Password; } }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="serverAddress">The address of the ASServer</param>
        /// <param name="username">The username to log in with</param>
        /// <param name="password">The password for the user to log in with</param>
        /// <param name="uploadType">The type of upload</param>
        /// <param name="documentData">The document data to upload</param>
        /// <param name="metaData">The metadata for the upload</param>
        public MUploadRequest(string serverAddress, string username, string password, EDocumentUploadType uploadType, EUploadedDocument metaData, byte[] documentData)
        {
            m_ServerAddress = serverAddress;
            m_Username = username;
            m_Password = password;
            m_UploadType = uploadType;
            m_MetaData = metaData;
            m_DocumentData = documentData;
        }
    }
}
