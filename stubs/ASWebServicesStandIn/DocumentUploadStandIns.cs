// Stand-in back-end (see Program.cs): the document upload services.
// - DocumentUploadService.svc (033's contract IDocumentUploadService, under /DocumentUpload_131025/): the service
//   side of 033 itself, MDocumentUploadServerManager, which keeps the documents in the crew-briefing database that
//   the machine's server strings name (HKLM SOFTWARE\SELNOTIX\ServerStrings CONNECT_CB / CONNECT_Files).
// - PPSDocumentUploadService: PDFs attached to flights, kept per account (the user's PPS name in users.txt) from
//   what callers send (records/ppsdocuments.txt and the files beside it); the list answers from them.
// - CrewBriefingUploadedDocumentsService: the standard documents of data/standarddocuments.txt; the documents
//   uploaded for an account (parts under the document's Guid, assembled into records/cbdocument_<guid>.pdf and
//   listed in records/cbdocuments.txt), their space against data/documentspace.txt, and the recipients to choose
//   from: the account's fleet (data/fleet.txt) and its flights and airports (data/registeredflights.txt).
// - UploadedDocumentsViewer/<guid> (plain HTTP): the online viewer of an uploaded document, answering its PDF.
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Net;
using System.Threading.Tasks;
using System.ServiceModel;
using ASDocumentUpload;
using ASDocumentUpload.Entity;
using ASDocumentUpload.Mediator;
using SelnoTix.Foundation.ASWebServices.CrewBriefingUploadedDocumentsServiceReference;
using SelnoTix.Foundation.ASWebServices.PPSDocumentUploadServiceReference;
using SelnoTix.Foundation.ASWebServices.Services.CrewBriefingUploadedDocumentsService;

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
            return Table("StandardDocuments", new[] { "description" }, m_Data.Rows("standarddocuments").Select(r => new object[] { r[0] }));
        }

        /// <summary>The account's documents that are not deleted, with the type and recipient in MissionName as the client reads it.</summary>
        public DataSet GetDocuments(string userName, string password)
        {
            var table = new DataTable("Documents");
            foreach (string column in new[] { "GUID", "MissionName", "Description", "FlightLogId", "SchTimeDep" })
                table.Columns.Add(column);
            table.Columns.Add("ExpiresAt", typeof(DateTime));
            table.Columns.Add("Kb", typeof(int));
            foreach (string[] r in Documents(Account(userName, password)))
                table.Rows.Add(r[0], r[2], r[3], r[5], r[6], DateTime.Parse(r[4], null, System.Globalization.DateTimeStyles.RoundtripKind), int.Parse(r[7]));
            var set = new DataSet("Documents");
            set.Tables.Add(table);
            return set;
        }

        public UploadedDocumentsCustomerInfo GetUploadedDocumentsCustomerInfo(string userName, string password)
        {
            string account = Account(userName, password);
            string[] space = m_Data.Rows("documentspace").FirstOrDefault(r => r[0] == account) ?? new[] { account, "0", "0" };
            List<string[]> documents = Documents(account);
            return new UploadedDocumentsCustomerInfo
            {
                UploadedDocumentsCount = documents.Count,
                UploadedDocumentsTotalSizeMB = (documents.Sum(r => int.Parse(r[7])) + 1023) / 1024,
                UploadedDocumentsAllowedSizeMB = int.Parse(space[1]),
                UploadedDocumentsBlockSizeMB = int.Parse(space[2])
            };
        }

        public bool DeleteDocument(string userName, string password, string documentGuid)
        {
            if (!Documents(Account(userName, password)).Any(r => r[0] == documentGuid))
                return false;
            m_Data.Record("cbdocumentsdeleted", documentGuid);
            File.Delete(m_Data.RecordPath("cbdocument_" + documentGuid + ".pdf"));
            return true;
        }

        public DataSet GetAircraftTails(string userName, string password) => Table("Tails", new[] { "AcftRegNumber" }, Fleet(userName, password).Select(r => r[1]).Distinct().Select(t => new object[] { t }));
        public DataSet GetAircraftTypes(string userName, string password) => Table("Types", new[] { "AcftType" }, Fleet(userName, password).Select(r => r[2]).Distinct().Select(t => new object[] { t }));
        public DataSet GetFlights(string userName, string password) => Table("Flights", new[] { "FlightLogID" }, Flights(userName, password).Select(r => new object[] { r[3] }));
        public DataSet GetSpecificFlights(string userName, string password) => Table("Flights", new[] { "FlightLogID", "SchTimeDep" }, Flights(userName, password).Select(r => new object[] { r[3], DateTime.Parse(r[8], null, System.Globalization.DateTimeStyles.RoundtripKind).ToString("yyyyMMddHHmm") }));
        public DataSet GetAirports(string userName, string password) => Table("Airports", new[] { "Airport" }, Flights(userName, password).SelectMany(r => r.Skip(4).Take(4)).Where(a => a.Length > 0).Distinct().Select(a => new object[] { a }));

        /// <summary>A part of the document with the Guid, added after the parts sent before.</summary>
        public bool UploadDocumentPart(string documentGuid, string base64Chunk)
        {
            byte[] part = Convert.FromBase64String(base64Chunk);
            using (var file = new FileStream(m_Data.RecordPath("cbupload_" + new Guid(documentGuid).ToString("N")), FileMode.Append))
                file.Write(part, 0, part.Length);
            return true;
        }

        /// <summary>The parts sent under the Guid become the account's document; false when none were sent or they are no PDF.</summary>
        public bool AssembleUploadedDocument(DocumentUploadInfo info)
        {
            string parts = m_Data.RecordPath("cbupload_" + new Guid(info.Guid).ToString("N"));
            if (!File.Exists(parts))
                return false;
            byte[] data = File.ReadAllBytes(parts);
            File.Delete(parts);
            if (data.Length < 5 || System.Text.Encoding.ASCII.GetString(data, 0, 5) != "%PDF-")
                return false;
            File.WriteAllBytes(m_Data.RecordPath("cbdocument_" + info.Guid + ".pdf"), data);
            Store(info, (data.Length + 1023) / 1024);
            return true;
        }

        /// <summary>A standard document (one of the list) for the recipient; false for a description not in the list.</summary>
        public bool UploadStandardDocument(DocumentUploadInfo info)
        {
            if (!m_Data.Rows("standarddocuments").Any(r => info.Description != null && info.Description.Contains(r[0])))
                return false;
            Store(info, 0);
            return true;
        }

        /// <summary>guid;account;mission name;description;expires at;flight log id;STD;kb</summary>
        private void Store(DocumentUploadInfo info, int kb)
        {
            if (!m_Data.Rows("users").Any(u => u[2] == info.PPSName))
                throw new FaultException("Unknown account " + info.PPSName);
            string missionName;
            switch (info.MissionId)
            {
                case -5: missionName = "Airport " + info.AirportIcaoIdentifier; break;
                case -4: missionName = "Acft Type " + info.AircraftType; break;
                case -3: missionName = "Acft Tail " + info.TailNumber; break;
                case -2: missionName = "Company Document"; break;
                case -1: missionName = "Default"; break;
                default: missionName = info.MissionId.ToString(); break;
            }
            m_Data.Record("cbdocuments", info.Guid, info.PPSName, missionName, info.Description, info.ExpiresAt.ToString("o"), info.FlightLogId, info.ScheduledDepartureTime, kb);
        }

        private List<string[]> Documents(string account)
        {
            var deleted = new HashSet<string>(m_Data.Records("cbdocumentsdeleted").Select(r => r[0]));
            return m_Data.Records("cbdocuments").Where(r => r[1] == account && !deleted.Contains(r[0])).ToList();
        }

        private IEnumerable<string[]> Fleet(string userName, string password)
        {
            string account = Account(userName, password);
            return m_Data.Rows("fleet").Where(r => r[0] == account);
        }

        private IEnumerable<string[]> Flights(string userName, string password)
        {
            string account = Account(userName, password);
            return m_Data.Rows("registeredflights").Where(r => r[0] == account);
        }

        private static DataSet Table(string name, string[] columns, IEnumerable<object[]> rows)
        {
            var table = new DataTable(name);
            foreach (string column in columns)
                table.Columns.Add(column);
            foreach (object[] row in rows)
                table.Rows.Add(row);
            var set = new DataSet(name);
            set.Tables.Add(table);
            return set;
        }

        private string Account(string userName, string password)
        {
            string[] user = m_Data.User(userName, password);
            if (user == null)
                throw new FaultException("Invalid username or password");
            return user[2];
        }
    }

    public class UploadedDocumentsViewerStandIn : HttpStandIn
    {
        private readonly DataFiles m_Data;

        public UploadedDocumentsViewerStandIn(DataFiles data, string prefix)
            : base(prefix)
        {
            m_Data = data;
        }

        protected override void Answer(HttpListenerContext context)
        {
            string guid = context.Request.Url.AbsolutePath.Split('/').Last();
            string file = Guid.TryParse(guid, out _) ? m_Data.RecordPath("cbdocument_" + guid + ".pdf") : null;
            byte[] body = file != null && File.Exists(file) ? File.ReadAllBytes(file) : new byte[0];
            context.Response.StatusCode = body.Length == 0 ? 404 : 200;
            context.Response.ContentType = "application/pdf";
            context.Response.OutputStream.Write(body, 0, body.Length);
            context.Response.Close();
        }
    }
}
