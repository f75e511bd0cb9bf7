// Stand-in back-end (see Program.cs): the document upload services.
// - DocumentUploadService.svc (033's contract IDocumentUploadService, under /DocumentUpload_131025/): the service
//   side of 033 itself, MDocumentUploadServerManager, which keeps the documents in the crew-briefing database that
//   the machine's server strings name (HKLM SOFTWARE\SELNOTIX\ServerStrings CONNECT_CB / CONNECT_Files).
// - PPSDocumentUploadService: PDFs attached to flights, kept per account (the user's PPS name in users.txt) from
//   what callers send (records/ppsdocuments.txt and the files beside it); the list answers from them.
// - CrewBriefingUploadedDocumentsService: the standard documents of data/standarddocuments.txt.
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.ServiceModel;
using ASDocumentUpload;
using ASDocumentUpload.Entity;
using ASDocumentUpload.Mediator;
using SelnoTix.Foundation.ASWebServices.CrewBriefingUploadedDocumentsServiceReference;
using SelnoTix.Foundation.ASWebServices.PPSDocumentUploadServiceReference;

namespace ASWebServicesStandIn
{
    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, ConcurrencyMode = ConcurrencyMode.Multiple, IncludeExceptionDetailInFaults = true)]
    public class DocumentUploadStandIn : IDocumentUploadService
    {
        private static MDocumentUploadServerManager Server => MDocumentUploadServerManager.Instance;

        public EDocumentCustomerState GetCustomerState(string username, string password) => Server.GetCustomerState(username, password);
        public List<EUploadedDocument> GetUploadedDocuments(string username, string password) => Server.GetUploadedDocuments(username, password);
        public void UploadLocalDocument(string username, string password, EDocumentUploadType uploadType, EUploadedDocument metaData, byte[] documentData) => Server.UploadLocalDocument(username, password, uploadType, metaData, documentData);
        public void UploadStandardDocument(string username, string password, EDocumentUploadType uploadType, EUploadedDocument metaData) => Server.UploadStandardDocument(username, password, uploadType, metaData);
        public void DeleteDocument(string username, string password, string guid) => Server.DeleteDocument(username, password, guid);
        public List<string> GetStandardDocuments() => Server.GetStandardDocuments();
        public List<EDocumentRecipient> GetPotentialRecipients(string username, string password, EDocumentUploadTypeSelectable type) => Server.GetPotentialRecipients(username, password, type);
    }

    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, ConcurrencyMode = ConcurrencyMode.Multiple)]
    public class PPSDocumentUploadStandIn : IPPSDocumentUpload
    {
        private readonly DataFiles m_Data;

        public PPSDocumentUploadStandIn(DataFiles data)
        {
            m_Data = data;
        }

        /// <summary>The documents of the user's account: id;account;kind;gufi;description;file;size;valid to.</summary>
        public Document[] GetUploadedDocuments(string userName, string password)
        {
            string account = Account(userName, password);
            return m_Data.Records("ppsdocuments").Where(r => r[1] == account)
                         .Select(r => new Document { ID = new Guid(r[0]), Description = r[4], FileSize = int.Parse(r[6]) }).ToArray();
        }

        public bool UploadDocumentToFlight(string userName, string password, SingleFlightDocumentRequest request) => Store(userName, password, "Document", request);
        public bool UploadLoadSheetDocument(string userName, string password, SingleFlightDocumentRequest request) => Store(userName, password, "LoadSheet", request);
        public bool UploadSingleEngineOpsDocument(string userName, string password, SingleFlightDocumentRequest request) => Store(userName, password, "SingleEngineOps", request);

        private bool Store(string userName, string password, string kind, SingleFlightDocumentRequest request)
        {
            string account = Account(userName, password);
            if (request.Data == null || request.Data.Length == 0 || request.Gufi == Guid.Empty)
                return false;
            var id = Guid.NewGuid();
            File.WriteAllBytes(m_Data.RecordPath("ppsdocument_" + id.ToString("N") + ".pdf"), request.Data);
            m_Data.Record("ppsdocuments", id, account, kind, request.Gufi, request.Description, request.FileName, request.Data.Length, request.ValidTo.ToString("o"));
            return true;
        }

        private string Account(string userName, string password)
        {
            string[] user = m_Data.User(userName, password);
            if (user == null)
                throw new FaultException("Invalid username or password");
            return user[2];
        }
    }

    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, ConcurrencyMode = ConcurrencyMode.Multiple)]
    public class CrewBriefingUploadedDocumentsStandIn : ICrewBriefingUploadedDocuments
    {
        private readonly DataFiles m_Data;

        public CrewBriefingUploadedDocumentsStandIn(DataFiles data)
        {
            m_Data = data;
        }

        public DataSet GetStandardDocumentList()
        {
            var table = new DataTable("StandardDocuments");
            table.Columns.Add("description");
            foreach (string[] row in m_Data.Rows("standarddocuments"))
                table.Rows.Add(row[0]);
            var set = new DataSet("StandardDocuments");
            set.Tables.Add(table);
            return set;
        }
    }
}
