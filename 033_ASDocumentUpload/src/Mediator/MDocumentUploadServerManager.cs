/*
 * Process-wide singleton that passes server-side document requests to one
 * MDocumentUploadServerAdapter. The private constructor reads the CONNECT_CB and CONNECT_Files
 * values from the local machine registry when the type is first used. Every later call then shares
 * that adapter and its settings. Each public method forwards its arguments unchanged and returns
 * the adapter's result.
 */
using System.Collections.Generic;
using System;
using ASDocumentUpload.Entity;
using Microsoft.Win32;
using ASDocumentUpload.Adapter;

namespace ASDocumentUpload.Mediator
{
    public sealed class MDocumentUploadServerManager
    {
        /// <summary>
        /// The static initializer runs the constructor once. If it throws, every later access to
        /// Instance throws TypeInitializationException.
        /// </summary>
        private static readonly MDocumentUploadServerManager m_Instance = new MDocumentUploadServerManager();

        public static MDocumentUploadServerManager Instance
        {
            get
            {
                return m_Instance;
            }
        }

        private MDocumentUploadServerAdapter m_Adapter;

        public List<EUploadedDocument> GetDocuments(string username, string password)
        {
            return m_Adapter.GetUploadedDocuments(username, password);
        }

        public EDocumentCustomerState GetCustomerState(string username, string password)
        {
            return m_Adapter.GetCustomerState(username, password);
        }

        public void UploadLocalDocument(string username, string password, EDocumentUploadType uploadType, EUploadedDocument metaData, Byte[] documentData)
        {
            m_Adapter.UploadLocalDocument(username, password, uploadType, metaData, documentData);
        }

        public void UploadStandardDocument(string username, string password, EDocumentUploadType uploadType, EUploadedDocument metaData)
        {
            m_Adapter.UploadStandardDocument(username, password, uploadType, metaData);
        }

        public void DeleteDocument(string username, string password, string guid)
        {
            m_Adapter.DeleteDocument(username, password, guid);
        }

        /// <summary>
        /// This overload takes no credentials and picks the document by flight log id and special
        /// type.
        /// </summary>
        public void DeleteDocument(int flightlogIdInt, string specialType)
        {
            m_Adapter.DeleteDocument(flightlogIdInt, specialType);
        }

        private MDocumentUploadServerManager()
        {
            // The key is opened read-only and closed by the using block once both values are read.
            using (var components = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\SELNOTIX\ServerStrings"))
            {
                var connectCb = components.GetValue("CONNECT_CB").ToString();
                var filesDir = components.GetValue("CONNECT_Files").ToString();
                m_Adapter = new MDocumentUploadServerAdapter(connectCb, filesDir);
            }
        }

        /// <summary>
        /// Makes the same adapter call as GetDocuments.
        /// </summary>
        public List<EUploadedDocument> GetUploadedDocuments(string username, string password)
        {
            return m_Adapter.GetUploadedDocuments(username,password);
        }

        public List<string> GetStandardDocuments()
        {
            return m_Adapter.GetStandardDocuments();
        }

        public List<EDocumentRecipient> GetPotentialRecipients(string username, string password, EDocumentUploadTypeSelectable type)
        {
            return m_Adapter.GetPotentialRecipients(username,password, type);
        }
        /// <summary>
        /// The boolean result comes straight from the adapter.
        /// </summary>
        public bool UploadFlightDocument(int flightlogIdInt, string text, string specialDocumentType, byte[] pdf, DateTime expirationTime)
        {
            return m_Adapter.UploadFlightDocument(flightlogIdInt,text,specialDocumentType,pdf,expirationTime);
        }
    }
}
