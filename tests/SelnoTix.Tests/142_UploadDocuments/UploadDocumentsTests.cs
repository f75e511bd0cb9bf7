/*
 * Exercises the upload module's validator, recipient converters and helpers, and DocumentUploader
 * against the crew-briefing uploaded documents service at the StandIn URL, which the constructor
 * registers before each test. Each test instance gets its own temporary folder: the field
 * initializer creates it and Dispose deletes it with its contents. The Pdf helper writes PDFs
 * generated with PdfPig into that folder. The upload test compares the bytes the service stored
 * under the document's Guid with the local file, then reads the document back through
 * GetDocumentsAsync and DocumentConverter.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Threading;
using SelnoTix.Domain.Configurations.Entity.Users;
using SelnoTix.Domain.Users;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Foundation.ASWebServices.Services.CrewBriefingUploadedDocumentsService;
using SelnoTix.Tests.ASWebServices;
using UglyToad.PdfPig.Content;
using UglyToad.PdfPig.Core;
using UglyToad.PdfPig.Fonts.Standard14Fonts;
using UglyToad.PdfPig.Writer;
using UploadDocuments.ViewModel;
using UploadDocuments.ViewModel.Converters;
using UploadDocuments.ViewModel.DocumentRecipients;
using UploadDocuments.ViewModel.DocumentUploader;
using UploadDocuments.ViewModel.Helpers;
using UploadDocuments.ViewModel.Validator;
using Xunit;

namespace SelnoTix.Tests.UploadDocuments
{
    /// <summary>The upload module's jobs that run without WPF, on the back-end stand-in's crew-briefing documents service.</summary>
    [Collection("WebServiceFactories")]
    public class UploadDocumentsTests : IDisposable
    {
        /// <summary>
        /// A shared user passed to the service's account queries; the specific-flight test expects
        /// exactly one flight for this account.
        /// </summary>
        static readonly EUser Pilot = new EUser(1, new EUserName("pilot1"), "secret1", null);
        /// <summary>
        /// A new Guid per test instance keeps repeated or concurrent runs from writing into the
        /// same folder.
        /// </summary>
        readonly string folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "p142", Guid.NewGuid().ToString("N"))).FullName;

        public UploadDocumentsTests()
        {
            // xUnit creates a new instance for each test, so this registration runs before every
            // test.
            WebServiceFactoryFacade.RegisterCrewBriefingUploadedDocumentsService(StandIn.Url("CrewBriefingUploadedDocumentsService"));
        }

        public void Dispose()
        {
            // The recursive delete removes the generated PDFs along with the folder.
            Directory.Delete(folder, true);
        }

        /// <summary>A PDF of the given pages of text.</summary>
        string Pdf(string name, int pages)
        {
            var builder = new PdfDocumentBuilder();
            var font = builder.AddStandard14Font(Standard14Font.Helvetica);
            for (int p = 0; p < pages; p++)
            {
                var page = builder.AddPage(PageSize.A4);
                for (int line = 0; line < 40; line++)
                    page.AddText("Crew notice page " + p + " line " + line + ": de-icing at stand only", 9, new PdfPoint(30, 800 - line * 18), font);
            }
            string path = Path.Combine(folder, name);
            File.WriteAllBytes(path, builder.Build());
            return path;
        }

        // Description length, the recipient type's characters and a readable PDF.
        [Fact]
        public void UploadDataIsValidated()
        {
            string pdf = Pdf("notice.pdf", 1);
            string text = Path.Combine(folder, "notice2.pdf");
            // A file with a .pdf name but plain-text content, used for the unreadable-PDF case.
            File.WriteAllText(text, "no pdf");

            Assert.True(UploadValidator.ValidateUploadData(pdf, "Crew notice", RecipientTypes.Airport, "EKCH,ESSA").IsSuccess);
            // "ab" gives the too-short message, while "Crew notice" in the line above passes.
            Assert.Equal("Description is too short!", UploadValidator.ValidateUploadData(pdf, "ab", RecipientTypes.Airport, "EKCH").ErrorMessage);
            // Lower-case "ekch" fails on its first character, and the message begins with that
            // character.
            Assert.StartsWith("e is not a valid character.", UploadValidator.ValidateUploadData(pdf, "Crew notice", RecipientTypes.Airport, "ekch").ErrorMessage);
            Assert.StartsWith("Could not validate PDF document", UploadValidator.ValidateUploadData(text, "Crew notice", RecipientTypes.Airport, "EKCH").ErrorMessage);
            // With no recipient type chosen, an empty recipient string gives the type message
            // rather than a recipient-character message.
            Assert.Equal("Please select a document recipient type", UploadValidator.ValidateUploadData(pdf, "Crew notice", RecipientTypes.NotSelected, "").ErrorMessage);
        }

        // The account's specific flights become recipients, picked again from the typed text.
        [Fact]
        public void SpecificFlightsAreRecipients()
        {
            // The service reply is converted to recipients, and Assert.Single below fails unless
            // the account has exactly one specific flight.
            var recipients = RecipientConverter.ConvertToSpecificFlightRecipients(WebServiceFactoryFacade.GetCrewBriefingUploadedDocumentsService().GetSpecificFlightsAsync(Pilot).Result);
            var flight = (SpecificFlightDocumentRecipient)Assert.Single(recipients);
            // ToString gives the flight id and its departure as twelve digits, year down to
            // minute, joined by " - ".
            Assert.Equal("DEM101 - 202612151230", flight.ToString());
            // Typing the flight's text with nothing selected yet returns that same instance as
            // newly picked.
            Assert.Same(flight, Assert.Single(DocumentRecipientHelper.GetUnSelectedItems("DEM101 - 202612151230", new List<DocumentRecipient>(), recipients)));
            // the text cleared: the selected flight is no longer a recipient
            Assert.Same(flight, Assert.Single(DocumentRecipientHelper.GetRemovedItems("", new List<DocumentRecipient> { flight }, recipients)));
        }

        // The departure time is read and written in Gregorian digits whatever calendar the culture counts in.
        [Fact]
        public void DepartureTimeKeepsItsDigitsInAnyCulture()
        {
            CultureInfo culture = Thread.CurrentThread.CurrentCulture;
            // ar-SA counts in a non-Gregorian calendar by default, so any culture-dependent
            // parsing or formatting of the time would change its digits.
            Thread.CurrentThread.CurrentCulture = new CultureInfo("ar-SA");
            try
            {
                var flight = new SpecificFlightDocumentRecipient();
                flight.SetScheduledDepartureTime("202612151230");
                Assert.Equal("202612151230", flight.GetScheduledDepartureTime());
            }
            finally
            {
                // The thread's culture is restored even when an assertion fails, so later tests on
                // this thread keep their culture.
                Thread.CurrentThread.CurrentCulture = culture;
            }
        }

        // The PDF goes up in Base64 parts and is assembled; the account's list then shows it for its airport.
        [Fact]
        public void DocumentIsUploadedInPartsAndListed()
        {
            string pdf = Pdf("briefing.pdf", 12);
            // Twelve pages are generated so that this size check holds; the check fails early if
            // the generated PDF gets smaller.
            Assert.True(new FileInfo(pdf).Length > 6000);
            // A fresh Guid names the stored file and picks the document out of the listing; the
            // EKCH airport identifier must come back as the listed recipient.
            var info = new DocumentUploadInfo { Guid = Guid.NewGuid().ToString(), Description = "De-icing notice", ExpiresAt = new DateTime(2031, 1, 1), FileName = pdf, PPSName = "PPS-DEMO", MissionId = -5, AirportIcaoIdentifier = "EKCH" };
            var uploader = new DocumentUploader();
            var progress = new List<double>();
            // Every progress report is kept, and the last one must be 100 once the upload has
            // completed.
            uploader.ProgressChanged += (s, e) => progress.Add(e.ProgressPercentage);

            // Result waits for the upload task; an exception inside it would surface as an
            // AggregateException.
            UploadDocumentResult result = uploader.UploadDocument(info, pdf).Result;

            // ErrorMessage is passed as the assertion message so that a failed upload shows the
            // service's reason.
            Assert.True(result.IsSuccess, result.ErrorMessage);
            Assert.Equal(100, progress.Last());
            // The assembled file is read from the records folder as cbdocument_<Guid>.pdf; equal
            // bytes show the parts were joined in order and decoded without loss.
            Assert.Equal(File.ReadAllBytes(pdf), File.ReadAllBytes(Path.Combine(StandIn.Folder, "data", "records", "cbdocument_" + info.Guid + ".pdf")));
            var service = WebServiceFactoryFacade.GetCrewBriefingUploadedDocumentsService();
            // Single with the Guid picks this upload out from any other documents the account
            // lists.
            UploadedDocumentInfo listed = DocumentConverter.ConvertToDocuments(service.GetDocumentsAsync(Pilot).Result).Single(d => d.Guid == info.Guid);
            Assert.Equal(RecipientTypes.Airport, listed.RecipientType);
            Assert.Equal("EKCH", listed.AdditionalData);
            Assert.Equal("De-icing notice", listed.Description);
        }
    }
}
