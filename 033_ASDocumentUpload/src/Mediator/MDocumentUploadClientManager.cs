/*
 * Client-side entry point for document upload, created for the logged-in user. Upload types come
 * from a type adapter. Ready-made documents come from a configured folder through the
 * auto-document adapter. Recipients, uploads, quota, listings, URLs and deletes go through a
 * client adapter built from the user's name and password. Uploads return the BackgroundWorker the
 * adapter hands back, and DeleteDocument starts its own. The four repository hooks inherited from
 * MBaseUserManager throw NotSupportedException, so the manager is used only through its own public
 * methods.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.DocumentUpload;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.ASMediator.Managers;
using SelnoTix.Legacy;
using SelnoTix.Domain.ASMediator;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.NavigationDatabase.Route;
using SelnoTix.Domain.ASRoute;
using ASDocumentUpload.Adapter;
using ASDocumentUpload.Entity;

namespace ASDocumentUpload.Mediator
{
    public class MDocumentUploadClientManager : MBaseUserManager<string, IEAutoDocument>
    {
        private IMDocumentUploadTypeAdapter m_UploadTypeAdapter;
        private IMAutoDocumentAdapter m_AutoDocumentAdapter;
        private MDocumentUploadClientAdapter m_DocumentUploadAdapter;

        public MDocumentUploadClientManager(IUser user) : base(user)
        {
            m_UploadTypeAdapter = new MDocumentUploadTypeAdapter();
            m_AutoDocumentAdapter = new MAutoDocumentAdapter(user);
            m_DocumentUploadAdapter = new MDocumentUploadClientAdapter(user.UserName.UserName, user.Password,false);
        }

        public IEnumerable<IEDocumentUploadType> GetUploadTypes()
        {
            return m_UploadTypeAdapter.GetAllData();
        }

        public IEnumerable<IEAutoDocument> GetAutoDocuments()
        {
            // Reads from the configured folder, or from the default folder when that setting is
            // empty.
            return m_AutoDocumentAdapter.GetAllData(GetDocumentPath());
        }

        public List<EDocumentRecipient> GetDocumentRecipients(EDocumentUploadTypeSelectable type)
        {
            return m_DocumentUploadAdapter.GetPotentialRecipients(type);
        }

        /// <summary>
        /// Copies the recipient's key fields into the metadata and takes the type's enum value as
        /// the document type.
        /// </summary>
        public BackgroundWorker UploadDocument(EDocumentUploadType uploadType, EDocumentUploadItem recipient, bool standardDocument, string description, string fileName,DateTime expiresAt,bool deleteWhenExpired)
        {
            var exp = expiresAt;
            // When deleteWhenExpired is false, the stored expiry becomes DateTime.MaxValue
            // whatever expiresAt says.
            if (!deleteWhenExpired)
                exp = DateTime.MaxValue;
            var metaData = new EUploadedDocument
                               {
                                   AcftType = recipient.AcftType,
                                   AirportIcao = recipient.AirportIcao,
                                   Description = description,
                                   ExpiresAt = exp,
                                   FlightLogId = recipient.FlightLogId,
                                   SchTimeDep = recipient.SchTimeDep,
                                   TailNumber = recipient.TailNumber,
                                   Type = uploadType.Type
                               };
            // A standard document sends only metadata. A local document is read fully into memory
            // here, so an unreadable file throws before any worker exists.
            if (standardDocument)
                return m_DocumentUploadAdapter.UploadStandardDocument(uploadType, metaData);
            return m_DocumentUploadAdapter.UploadLocalDocument(uploadType, metaData, File.ReadAllBytes(fileName));
        }

        public IEDocumentCustomerState GetCustomerState()
        {
            return m_DocumentUploadAdapter.GetCustomerState();
        }

        /// <summary>
        /// Static, so GetAutoDocuments and other callers can resolve the folder without an
        /// instance.
        /// </summary>
        public static string GetDocumentPath()
        {
            var path = PPS2CBSettings.DOC2CBDir;
            if (String.IsNullOrEmpty(path))
                path = PPS2CBSettings.DefaultDOC2CBDir;
            return path;
        }

        public IEnumerable<IEUploadedDocument> GetUploadedDocuments()
        {
            return m_DocumentUploadAdapter.GetUploadedDocuments();
        }

        public string GetDocumentURL(string guid)
        {
            var httpPath = m_DocumentUploadAdapter.GetHttpPath();
            // With base path P and guid G the result is "P/uploadeddocsviewer/file.pdf?GUID=G".
            return String.Format("{0}/uploadeddocsviewer/file.pdf?GUID={1}", httpPath, guid);
        }

        /// <summary>
        /// The delete starts at once. The guid travels as the worker argument and
        /// DeleteDocumentWork reads it back from e.Argument. An exception there reaches the caller
        /// only through the worker's RunWorkerCompleted Error.
        /// </summary>
        public BackgroundWorker DeleteDocument(string guid)
        {
            var worker = new BackgroundWorker();
            worker.DoWork += DeleteDocumentWork;
            worker.RunWorkerAsync(guid);
            return worker;
        }

        private void DeleteDocumentWork(object sender, DoWorkEventArgs e)
        {
            m_DocumentUploadAdapter.DeleteDocument(e.Argument.ToString());
        }

        /// <summary>
        /// Uses the most recent navigation data set valid at the current UTC time. Airports without
        /// an IATA code are skipped and the match is case-sensitive. The result is the airport's
        /// Identifier, or an empty string when there is no data set or no match.
        /// </summary>
        public string GetIcaoFromIata(string iataCode)
        {
            var navSet = EApplicationAccessor.GenericInstance.ApplicationSettings.GetInstalledNAV2Data().GetMostRecentValidNAVDataSet(DateTime.UtcNow, true);
            if (navSet == null)
                return "";
            var navManager = NavigationDataManagerAccessor.Instance(navSet);
            var airport = navManager.Repository.Airports.FirstOrDefault(a => !String.IsNullOrEmpty(a.IATA) && a.IATA == iataCode);
            if (airport != null)
                return airport.Identifier;
            return "";
        }

        /// <summary>
        /// The base class's repository machinery is not used here; reaching this hook throws.
        /// </summary>
        protected override MGenericCompositeRepository<string, IEAutoDocument> GetCompositeRepoType()
        {
            throw new NotSupportedException();
        }

        protected override MGenericRepository<string, IEAutoDocument> instantiateRepository(IMGenericAdapter<string, IEAutoDocument> adapter)
        {
            throw new NotSupportedException();
        }

        protected override IMAdapterFactory<string, IEAutoDocument> getAdapterFacotry()
        {
            throw new NotSupportedException();
        }

        protected override IMLocator GetLocator()
        {
            throw new NotSupportedException();
        }
    }
}
