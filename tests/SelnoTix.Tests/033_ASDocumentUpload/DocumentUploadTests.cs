using System;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Threading;
using ASDocumentUpload.Adapter;
using ASDocumentUpload.Entity;
using ASDocumentUpload.Mediator;
using Microsoft.Win32;
using Moq;
using SelnoTix.ASDocumentUpload.Mediator;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.DocumentUpload;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Domain.Configurations.Entity.Users;
using SelnoTix.Domain.Users;
using SelnoTix.Legacy;
using SelnoTix.Tests.ASWebServices;
using SelnoTix.Tests.DomainASLocation;
using SelnoTix.Tests.NavigationDataManager;
using SelnoTix.Tests.SqlServerStandIn;
using Xunit;

namespace SelnoTix.Tests.DocumentUpload
{
    /// <summary>
    /// Document upload on the crew-briefing database of the SQL Server stand-in (CREWBRIEFING, with its standard documents,
    /// and WX), named by the machine's server strings; the clients talk to the back-end stand-in, whose
    /// DocumentUploadService.svc runs 033's server manager on the same databases.
    /// </summary>
    [Collection(Installation.Collection)]
    public class DocumentUploadTests
    {
        static readonly object s_Lock = new object();
        static bool s_Created;

        /// <summary>The databases (once) and the server strings that point at them (again for each test, as an installation test may remove them).</summary>
        static void Server()
        {
            lock (s_Lock)
            {
                if (!s_Created)
                {
                    SqlServer.RunScript("CREWBRIEFING", Path.Combine(StandIn.RepoRoot, "033_ASDocumentUpload/src/Database/CrewBriefingDocuments.sql"));
                    SqlServer.RunScript("WX", Path.Combine(StandIn.RepoRoot, "063_CALVELIA/src/Schema.sql"));
                    SqlServer.Execute("CREWBRIEFING", "INSERT INTO cbusers (username, password, ppsname) VALUES ('pilot1', 'secret1', 'PPS-DEMO'), ('doc1', 'pw1', 'NORDIC'), ('doc2', 'pw2', 'BALTIC')");
                    SqlServer.Execute("CREWBRIEFING", "INSERT INTO uploadeddocumentsspacelimit (ppsname, spaceallowedmb) VALUES ('NORDIC', 50), ('PPS-DEMO', 20)");
                    SqlServer.Execute("CREWBRIEFING", "INSERT INTO NationalSWXCharts (Description, DisplayOrder, FileData) VALUES ('SWC Scandinavia', 2, @Chart), ('SWC Europe', 1, @Chart)", "@Chart", new byte[3000]);
                    s_Created = true;
                }
            }
            using (RegistryKey strings = Registry.LocalMachine.CreateSubKey(@"SOFTWARE\SELNOTIX\ServerStrings"))
            {
                strings.SetValue("CONNECT_CB", SqlServer.ConnectionString("CREWBRIEFING"));
                strings.SetValue("CONNECT_Files", SqlServer.ConnectionString("CREWBRIEFING"));
            }
        }

        static void Flight(int id, string account, string flight, string dep, string dest, string tail = "OY-KAA", string type = "B738", string when = "209912311200") =>
            SqlServer.Execute("CREWBRIEFING", "INSERT INTO flightlogs (id, ppsname, flightlogid, schtimedep, AcftRegNumber, TOA, DepApt, DestApt) VALUES (@Id, @Account, @Flight, @When, @Tail, @Type, @Dep, @Dest)",
                "@Id", id, "@Account", account, "@Flight", flight, "@When", when, "@Tail", tail, "@Type", type, "@Dep", dep, "@Dest", dest);

        static string Count(string where, params object[] parameters)
        {
            using (var connection = new System.Data.SqlClient.SqlConnection(SqlServer.ConnectionString("CREWBRIEFING")))
            using (var command = new System.Data.SqlClient.SqlCommand("SELECT count(*) FROM UploadedDocuments WHERE " + where, connection))
            {
                for (int i = 0; i < parameters.Length; i += 2)
                    command.Parameters.AddWithValue((string)parameters[i], parameters[i + 1]);
                connection.Open();
                return command.ExecuteScalar().ToString();
            }
        }

        static MDocumentUploadServerManager Manager => MDocumentUploadServerManager.Instance;

        /// <summary>Waits for the upload worker; a failed upload shows in the rows the test then reads.</summary>
        static void Finish(BackgroundWorker worker)
        {
            for (int i = 0; i < 600 && worker.IsBusy; i++)
                Thread.Sleep(100);
        }

        // A local document is stored for the user's account; the quota counts it (no other test keeps a
        // NORDIC document).
        [Fact]
        public void LocalDocumentIsStoredAndCounted()
        {
            Server();
            Manager.UploadLocalDocument("doc1", "pw1", new EDocumentUploadTypeTailNumber(), new EUploadedDocument { TailNumber = "OY-KBB", Description = "MEL", ExpiresAt = new DateTime(2030, 1, 1) }, new byte[2500000]);
            var state = Manager.GetCustomerState("doc1", "pw1");
            Assert.Equal((2, 1, 50), (state.UploadedMB, state.UploadedCount, state.MaxMB));
            var document = Assert.Single(Manager.GetDocuments("doc1", "pw1"));
            Assert.Equal((UploadType.Tailnumber, "OY-KBB", "MEL", 2500, new DateTime(2030, 1, 1)), (document.Type, document.TypeKey, document.Description, document.Size, document.ExpiresAt));
            Assert.Equal("Invalid username or password", Assert.Throws<Exception>(() => Manager.GetCustomerState("doc1", "wrong")).Message);
        }

        // A standard document goes in through the stored procedure, without file data.
        [Fact]
        public void StandardDocumentGoesThroughTheProcedure()
        {
            Server();
            Manager.UploadStandardDocument("doc2", "pw2", new EDocumentUploadTypeAirport(), new EUploadedDocument { AirportIcao = "EK%", Description = "SWC Scandinavia" });
            var document = Manager.GetUploadedDocuments("doc2", "pw2").Single(d => d.Description == "SWC Scandinavia");
            Assert.Equal((UploadType.Airport, "EK*", 3), (document.Type, document.TypeKey, document.Size));
            // The account has no space limit row.
            Assert.Equal(0, Manager.GetCustomerState("doc2", "pw2").MaxMB);
        }

        // A generated PDF is attached to a flight log and removed again by its special type.
        [Fact]
        public void FlightDocumentIsAttachedToItsFlightLog()
        {
            Server();
            Flight(401, "NORDIC", "NOR401", "EKCH", "ENGM");
            Assert.True(Manager.UploadFlightDocument(401, "RAIM prediction", "RAIM", new byte[] { 1, 2, 3 }, new DateTime(2030, 1, 2)));
            Assert.Equal("1", Count("FlightLogIdInt = 401 AND SpecialType = 'RAIM' AND PPSName = 'NORDIC' AND FlightLogID = 'NOR401' AND MissionIDInt = 1"));
            Assert.False(Manager.UploadFlightDocument(499, "none", "RAIM", new byte[] { 1 }, DateTime.Now));
            Manager.DeleteDocument(401, "RAIM");
            Assert.Equal("0", Count("FlightLogIdInt = 401"));
        }

        // Recipients per upload type (airports named with their IATA code, only flights still to come), standard
        // documents in display order, and delete by guid only within the account.
        [Fact]
        public void RecipientsStandardDocumentsAndDelete()
        {
            Server();
            SqlServer.Execute("WX", "INSERT INTO APTUPD (ICAO, IATA) VALUES ('EKCH', 'CPH'), ('ESSA', 'ARN')");
            Flight(501, "BALTIC", "BAL501", "EKCH", "ESSA");
            Flight(502, "BALTIC", "BAL502", "ESSA", "EKCH", when: "200001011200");
            var airports = Manager.GetPotentialRecipients("doc2", "pw2", new EDocumentUploadTypeAirport());
            Assert.Equal(new[] { "EKCH (CPH)", "ESSA (ARN)" }, airports.Select(r => r.Name).OrderBy(n => n));
            var flights = Manager.GetPotentialRecipients("doc2", "pw2", new EDocumentUploadTypeFlight());
            Assert.Equal("BAL501 - 209912311200", Assert.Single(flights).Name);
            Assert.Equal(new[] { "SWC Europe", "SWC Scandinavia" }, Manager.GetStandardDocuments());

            Manager.UploadLocalDocument("pilot1", "secret1", new EDocumentUploadTypeCompany(), new EUploadedDocument { Description = "Ops manual", ExpiresAt = DateTime.MaxValue }, new byte[] { 1 });
            string guid = Manager.GetUploadedDocuments("pilot1", "secret1").Single(d => d.Description == "Ops manual").Guid;
            Manager.DeleteDocument("doc1", "pw1", guid);
            Assert.Equal("1", Count("GUID = @Guid", "@Guid", guid));
            Manager.DeleteDocument("pilot1", "secret1", guid);
            Assert.Equal("0", Count("GUID = @Guid", "@Guid", guid));
        }

        // The client uploads over the service contract to DocumentUploadService.svc, reads the quota,
        // the recipients and deletes.
        [Fact]
        public void ClientUploadsThroughTheDocumentUploadService()
        {
            Server();
            Flight(601, "PPS-DEMO", "DEM601", "EKCH", "ESSA", tail: "OY-KCC");
            Installation.FreshSettingsReader();
            PPS2CBSettings.HTTPPath = "http://127.0.0.1:" + StandIn.Port;
            var client = new MDocumentUploadClientAdapter("pilot1", "secret1");
            string file = Path.GetTempFileName();
            File.WriteAllBytes(file, new byte[] { 37, 80, 68, 70 });
            Finish(client.UploadLocalDocument(new EDocumentUploadTypeAcftType(), new EUploadedDocument { AcftType = "A320", Description = "Cabin", ExpiresAt = DateTime.MaxValue }, File.ReadAllBytes(file)));
            Finish(client.UploadStandardDocument(new EDocumentUploadTypeAllFlights(), new EUploadedDocument { Description = "SWC Europe" }));
            Assert.Equal("1", Count("PPSName = 'PPS-DEMO' AND AcftType = 'A320' AND MissionIDInt = -4 AND length(FileData) = 4"));
            Assert.Equal("1", Count("PPSName = 'PPS-DEMO' AND Description = 'SWC Europe' AND MissionIDInt = -1"));
            Assert.Equal(20, client.GetCustomerState().MaxMB);
            Assert.Contains(client.GetPotentialRecipients(new EDocumentUploadTypeTailNumber()), r => r.Name == "OY-KCC");

            string guid = Manager.GetUploadedDocuments("pilot1", "secret1").Single(d => d.Description == "Cabin").Guid;
            client.DeleteDocument(guid);
            Assert.Equal("0", Count("GUID = @Guid", "@Guid", guid));

        }

        // The manager of the logged-in user turns an IATA code into the ICAO code of the newest NAV2 data set, and
        // uploads a document for that airport whose viewer URL it then gives.
        [Fact]
        public void ManagerLooksUpIcaoAndUploadsForTheAirport()
        {
            using (var installation = Nav2.Install())
            {
                Server();
                EApplicationAccessor.SetApplicationInstance(ASConfiguration.EApplication.Instance);
                SqlServer.Execute("CREWBRIEFING", "INSERT INTO cbusers (username, password, ppsname) VALUES (@Name, 'secret1', 'PPS-DEMO')", "@Name", installation.User.UserNameString);
                Installation.FreshSettingsReader();
                PPS2CBSettings.HTTPPath = "http://127.0.0.1:" + StandIn.Port;
                var manager = new MDocumentUploadClientManager(installation.User);

                string icao = manager.GetIcaoFromIata("CPH");
                Assert.Equal("EKCH", icao);
                Assert.Equal("", manager.GetIcaoFromIata("cph"));
                Assert.Equal("", manager.GetIcaoFromIata(""));

                string file = Path.GetTempFileName();
                File.WriteAllBytes(file, new byte[] { 37, 80, 68, 70, 45, 49 });
                Finish(manager.UploadDocument(new EDocumentUploadTypeAirport(), new EDocumentUploadItem { AirportIcao = icao }, false, "Deicing", file, new DateTime(2030, 1, 1), false));
                var document = Manager.GetUploadedDocuments(installation.User.UserNameString, "secret1").Single(d => d.Description == "Deicing");
                Assert.Equal((UploadType.Airport, "EKCH", DateTime.MaxValue.Date), (document.Type, document.TypeKey, document.ExpiresAt.Date));
                Assert.Equal(PPS2CBSettings.HTTPPath + "/uploadeddocsviewer/file.pdf?GUID=" + document.Guid, manager.GetDocumentURL(document.Guid));
            }
        }

        // Airport recipients are checked as IATA (three letters) or ICAO codes; wildcards pass.
        [Fact]
        public void AirportRecipientsAreCheckedCodes()
        {
            var airport = new EDocumentUploadTypeAirport();
            Assert.Equal("", airport.GetRecipientError("CPH,EKCH,EK*"));
            Assert.Equal("C1H is not a valid IATA code", airport.GetRecipientError("C1H"));
            Assert.Equal("EKCHX is not a valid ICAO code", airport.GetRecipientError("EKCHX"));
            Assert.Equal("EK%", airport.GetRecipientFromString("EK*").AirportIcao);
            Assert.False(new EDocumentUploadTypeFlight().ExpirationDatePossible);
        }
    }

    /// <summary>The clients of the back-end stand-in's PPS document upload and crew-briefing documents services.</summary>
    [Collection("WebServiceFactories")]
    public class DocumentUploadServiceTests
    {
        static readonly EUser Pilot = new EUser(1, new EUserName("pilot1"), "secret1", null);

        // Generated PDFs go to the flight (by its Gufi) through the PPS document upload service (the flight
        // specification is 036's, not built yet); the account's document list then holds them.
        [Fact]
        public void GeneratedPdfsAreUploadedToTheFlight()
        {
            WebServiceFactoryFacade.RegisterPPSDocumentUploadService(StandIn.Url("PPSDocumentUploadService"));
            var flight = new Mock<IEFlightSpecification>();
            flight.SetupGet(f => f.User).Returns(Pilot);
            flight.SetupGet(f => f.Gufi).Returns(Guid.NewGuid());
            flight.SetupGet(f => f.DepartureTime).Returns(new DateTime(2030, 5, 1, 10, 0, 0));
            string folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName;
            string loadsheet = Path.Combine(folder, "Loadsheet.pdf");
            File.WriteAllBytes(loadsheet, new byte[] { 37, 80, 68, 70, 45 });

            Assert.True(MPPSDocumentUploadManager.UploadLoadSheetDocument(flight.Object, loadsheet));
            Assert.True(MPPSDocumentUploadManager.UploadDocumentToFlight(flight.Object, loadsheet));
            Assert.False(MPPSDocumentUploadManager.UploadSingleEngineOpsDocument(flight.Object, null));
            var stored = StandIn.Records("ppsdocuments").Select(l => l.Split(';')).Where(r => r[3] == flight.Object.Gufi.ToString()).ToList();
            Assert.Equal(new[] { "LoadSheet", "Document" }, stored.Select(r => r[2]));
            Assert.Equal("Loadsheet", stored[0][4]);
            Assert.StartsWith("2030-05-02T10:00:00", stored[0][7]);
            // The account's document list (a client made without the server address, which this list does not use)
            Assert.Contains(new MDocumentUploadClientAdapter("pilot1", "secret1", true).GetUploadedDocuments(), d => d.Description == "Loadsheet" && d.Size == 5);
        }

        // Auto documents are the local PDFs of the folder and the server's standard documents; upload types by id.
        [Fact]
        public void AutoDocumentsAndUploadTypes()
        {
            WebServiceFactoryFacade.RegisterCrewBriefingUploadedDocumentsService(StandIn.Url("CrewBriefingUploadedDocumentsService"));
            string folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName;
            File.WriteAllText(Path.Combine(folder, "Crew notice.pdf"), "%PDF");
            File.WriteAllText(Path.Combine(folder, "notes.txt"), "x");
            var documents = new MAutoDocumentAdapter(Pilot).GetAllData(folder).ToList();
            Assert.Single(documents.OfType<ELocalAutoDocument>());
            Assert.Equal(3, documents.OfType<EServerAutoDocument>().Count());

            var types = new MDocumentUploadTypeAdapter();
            Assert.Equal(7, types.GetAllData().Count());
            Assert.IsType<EDocumentUploadTypeAirport>(types.GetData(new EDocumentUploadTypeAirport().GetIdentifier()));
        }
    }
}
