/*
 * Holds one document recipient as serializable data: a selectable upload type, an array of key
 * values and a display name. GetDocumentKey hands the key values to the type to build the upload
 * item.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.DocumentUpload;
using System;
using System.Runtime.Serialization;

namespace ASDocumentUpload.Entity
{
    [DataContract()]
    public class EDocumentRecipient : IEDocumentRecipient
    {
        private EDocumentUploadTypeSelectable m_Type;
        private string [] m_Key;
        private string m_Name;

        /// <summary>
        /// Stores the given array reference without copying it, so later changes to the caller's
        /// array show through KeyValues.
        /// </summary>
        public EDocumentRecipient(EDocumentUploadTypeSelectable type, string [] key, string name)
        {
            m_Type = type;
            m_Key =key;
            m_Name =name;
        }
        [DataMember()]
        public string Name
        {
            get
            {
                return m_Name;
            }
            set
            {
                m_Name = value;
            }
        }
        [DataMember()]
        public EDocumentUploadTypeSelectable Type
        {
            get
            {
                return m_Type;
            }
            set 
            {
                m_Type = value;
            }
        }
        /// <summary>
        /// Returns Name alone, which is null if no name was given.
        /// </summary>
        public override string ToString()
        {
            return Name;
        }

        [DataMember()]
        public string[] KeyValues
        {
            get
            {
                return m_Key;
            }
            set
            {
                m_Key = value;
            }
        }

        /// <summary>
        /// The result depends on the current Type and KeyValues, and both can be replaced through
        /// their setters after construction.
        /// </summary>
        public IEDocumentUploadItem GetDocumentKey()
        {
            return m_Type.GetDocumentKey(KeyValues);
        }
    }
}
