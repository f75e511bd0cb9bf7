/*
 * Tests the airport information data access manager against a NAV2 test installation. NAV2
 * airports and the account's user airport rows are merged into one list keyed by ICAO code. Edits
 * and contacts are saved to an XML file and read back by a second manager, and an airport's sheet
 * is rendered to PDF. A document is also fetched through the control-panel service's link into the
 * PDF folder. Manager wires the file paths, navigation data and optional control-panel client, and
 * each test calls GetAirportList before looking airports up.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Foundation.ASWebServices.Interfaces;
using SelnoTix.Tests.AcuKwikViewer;
using SelnoTix.Tests.ASWebServices;
using SelnoTix.Tests.DomainASLocation;
using SelnoTix.Tests.NavigationDataManager;
using WPFModule.AirportInformation.Services;
using WPFModule.AirportInformation.Services.DataAccess;
using Xunit;

namespace SelnoTix.Tests.AirportInformation
{
    [Collection(Installation.Collection)]
    public class AirportInformationTests
    {
        /// <summary>
        /// Each call builds a new manager that reads the files again, so a second one on the same
        /// installation sees what the first one saved; controlPanel stays null for tests that
        /// download nothing.
        /// </summary>
        private static DataAccessManager Manager(Installation installation, IControlPanelService controlPanel = null)
        {
            string notepad = Path.Combine(installation.AccountPath, "ASNotepad");
            var fileIO = new FileIO();
            fileIO.Init(Path.Combine(notepad, "AirportInfos.xml"), Path.Combine(notepad, "userapt.csv"), Path.Combine(installation.SharedPath, "pdf"), "key");
            // The provider and the manager each get their own DataObjectManager instance.
            return new DataAccessManager(new DataProvider(installation.User, controlPanel, fileIO, new WPFModule.AirportInformation.Services.DataAccess.NavigationDataManager(), new DataObjectManager()), new DataObjectManager());
        }

        // NAV2 airports and the account's user airports in one list; an airport's remarks and a new
        // contact saved to AirportInfos.xml and merged in again; its sheet as a PDF.
        [Fact]
        public void AirportsAreMergedEditedSavedAndPrinted()
        {
            // The text passed in becomes the account's user airport rows, semicolon-separated;
            // this one adds airport ZZZA.
            using (var installation = Nav2.Install("ZZZA;Farm Strip;49.8;9.1;2;500;20;ZZA;;EDGG\r\n"))
            {
                var manager = Manager(installation);
                // Problems are collected as text in feedback rather than thrown, so an empty list
                // means the airport list loaded.
                manager.GetAirportList(Nav2.ValidTime, out List<string> feedback);
                Assert.Empty(feedback);
                Assert.Contains("ZZZA", manager.AllAirports.Keys);

                // The lookup ignores case: "eddf" finds the entry that later loads as "EDDF". The
                // latitude is formatted as a hemisphere letter, degrees, a colon and decimal
                // minutes.
                AirportInformationData frankfurt = manager.GetAirportInformation("eddf");
                Assert.Equal("FRA", frankfurt.IATA);
                Assert.Equal("N50:01.59", frankfurt.FormatedLatitude);
                Assert.Equal("RW25C", frankfurt.Runways.Single().Name);
                Assert.False(frankfurt.IsDirty());

                frankfurt.Remarks = "Slots from 06:00";
                // The cast to Contact is what gives access to Name.
                var contact = (Contact)manager.CreateContact();
                contact.Name = "Ground ops";
                frankfurt.AddContact(contact);
                Assert.True(frankfurt.IsDirty());
                manager.SaveAirportInformation(frankfurt, out feedback);
                Assert.Empty(feedback);

                // A second manager shows that the remark and contact came from the saved file, not
                // from the first manager's memory.
                var again = Manager(installation);
                again.GetAirportList(Nav2.ValidTime, out feedback);
                AirportInformationData saved = again.GetAirportInformation("EDDF");
                Assert.Equal("Slots from 06:00", saved.Remarks);
                Assert.Equal("Ground ops", saved.Contacts.Single().Name);

                // The call returns the path of the written PDF; PdfPig reads it back and the
                // contact's name must appear in its page text.
                string pdf = again.GetAirportInformationPDF(saved, out feedback);
                Assert.Empty(feedback);
                using (var document = UglyToad.PdfPig.PdfDocument.Open(pdf))
                    Assert.Contains("Ground ops", string.Join(" ", document.GetPages().Select(p => p.Text)));
            }
        }

        // A user airport written in lower case is listed, and what is saved for it comes back; a user airport row
        // without coordinates keeps the NAV2 position; the airport the save hands back is a copy, not the list's entry.
        [Fact]
        public void UserAirportsInLowerCaseOrWithoutPositionAreMergedAndSaved()
        {
            // Two user rows: "zzzb" in lower case with a position, and an EDDF row with empty name
            // and coordinates but a runway length of 4000.
            using (var installation = Nav2.Install("zzzb;Hill Strip;49.5;9.5;2;800;15;;;EDGG\r\nEDDF;;;;;;4000;;;EDGG\r\n"))
            {
                var manager = Manager(installation);
                manager.GetAirportList(Nav2.ValidTime, out List<string> feedback);
                // The EDDF row's empty coordinates leave NAV2's position in place.
                Assert.Equal("N50:01.59", manager.GetAirportInformation("EDDF").FormatedLatitude);

                AirportInformationData hill = manager.GetAirportInformation("ZZZB");
                Assert.Equal("Hill Strip", hill.Name);
                hill.Remarks = "Grass";
                // Save returns an object distinct from the listed entry: changing Remarks on it
                // afterwards leaves the listed entry at "Grass".
                hill = manager.SaveAirportInformation(hill, out feedback);
                hill.Remarks = "Closed";
                Assert.Equal("Grass", manager.GetAirportInformation("ZZZB").Remarks);

                var again = Manager(installation);
                again.GetAirportList(Nav2.ValidTime, out feedback);
                // A reload from disk returns the saved remark under the upper-case code.
                Assert.Equal("Grass", again.GetAirportInformation("ZZZB").Remarks);
            }
        }

        // The AC-U-KWIK document of the airport, from the link the control-panel service gives the user, is saved in the PDF folder.
        [Fact]
        public void TheAcuKwikDocumentOfTheAirportIsDownloaded()
        {
            // The user name is given in capitals, but the link in the downloaded text carries it
            // in lower case.
            using (var installation = new Installation(Nav2.ConnectionString, "PILOT1"))
            {
                Directory.CreateDirectory(Path.Combine(installation.SharedPath, "pdf"));
                // Registering the service endpoint and the document host lets the whole download
                // run inside the process.
                WebServiceFactoryFacade.RegisterControlPanelService(StandIn.Url("ControlPanelService"));
                AcuKwikHost.Register();
                var manager = Manager(installation, WebServiceFactoryFacade.GetControlPanelService());
                manager.GetAirportList(Nav2.ValidTime, out List<string> feedback);

                // The file lands directly in the PDF folder and holds the response body unchanged.
                string file = manager.GetAcuKwikAsPDF(manager.GetAirportInformation("EDDF"), out feedback);
                Assert.Empty(feedback);
                Assert.Equal(Path.Combine(installation.SharedPath, "pdf"), Path.GetDirectoryName(file));
                Assert.Equal("guide of https://acukwik.invalid/airport/EDDF?user=pilot1", File.ReadAllText(file));
            }
        }
    }
}
