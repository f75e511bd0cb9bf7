/*
 * Checks the flow information and tracks module from weather folder files to a listed selection, a
 * PDF and an upload request. Each test gets a fresh temporary folder with two track message files,
 * and a view model built over a file reader on that folder. It also gets a communication handler
 * whose upload event a test can hook, and Dispose deletes the folder. Each test calls
 * BuildUpViewModel first to fill DataItems.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using FlowInformationAndTracks.DataAccess;
using FlowInformationAndTracks.Resources;
using FlowInformationAndTracks.ViewModels;
using MvvmFoundation.ModuleIntegration.InterModuleCommunicationHandling;
using SelnoTix.Domain.Configurations.Entity.Users;
using SelnoTix.Domain.Users;
using Xunit;

namespace SelnoTix.Tests.FlowInformationAndTracks
{
    public class FlowInformationAndTracksTests : IDisposable
    {
        /// <summary>
        /// xUnit builds a new class instance for each test, so every test gets its own GUID-named
        /// subfolder.
        /// </summary>
        private readonly string wxFolder = Path.Combine(Path.GetTempPath(), "p100", Guid.NewGuid().ToString("N"));
        private readonly InterModuleCommunicationHandler handler = new InterModuleCommunicationHandler();
        private readonly FlowInformationAndTracksViewModel viewModel;

        public FlowInformationAndTracksTests()
        {
            Directory.CreateDirectory(wxFolder);
            File.WriteAllText(Path.Combine(wxFolder, "TRACKE.PPS"), "A 57/20 58/30 59/40 60/50\nEAST LVLS 320 340");
            // 150 lines make this message long enough to run over further pages of the PDF.
            File.WriteAllText(Path.Combine(wxFolder, "PACOTS.PPS"), string.Join("\n", Enumerable.Range(1, 150).Select(i => "TRACK " + i + " KALNA 45N160E")));
            var fileIO = new FileIO();
            // The second folder is where generated PDFs are written, as the upload test checks.
            fileIO.Init(wxFolder, Path.Combine(wxFolder, "pdf"), "key");
            var user = new EUser(1, new EUserName("dispatch1"), "secret3", null);
            viewModel = new FlowInformationAndTracksViewModel(new DataAccessManager(new DataProvider(fileIO, new FileUploadIntegration(handler, user))));
        }

        public void Dispose()
        {
            Directory.Delete(wxFolder, true);
        }

        // The list holds the messages the weather data folder has, named by the module's texts.
        [Fact]
        public void ListsTheMessagesOfTheWeatherFolder()
        {
            viewModel.BuildUpViewModel();
            // Both lists are sorted before comparing, so item order is not asserted. The
            // descriptions come from the module's texts, which is why TRACKE.PPS appears under its
            // text name rather than its file name.
            Assert.Equal(new[] { "PACOTS", "NAT Tomorrow" }.OrderBy(d => d), viewModel.DataItems.Select(d => d.FileDescription).OrderBy(d => d));
            Assert.Equal(Path.Combine(wxFolder, "PACOTS.PPS"), viewModel.DataItems.Single(d => d.FileDescription == "PACOTS").FilePath);
            Assert.Equal("Flow Information & Tracks", TextResources.ModuleName);
        }

        // The toggled messages become one PDF, a long message running over further pages.
        [Fact]
        public void SelectedMessagesMakeOnePdf()
        {
            viewModel.BuildUpViewModel();
            foreach (var item in viewModel.DataItems)
            {
                viewModel.SelectedItem = item;
                // The toggle command acts on SelectedItem, so each item is made the selected one
                // first.
                viewModel.CommandToggleFileSelection.Execute(null);
            }
            Assert.All(viewModel.DataItems, d => Assert.True(d.Selected));

            // A separate manager with no upload integration builds the PDF directly. Feedback
            // collects any problems and stays empty here.
            string pdf = new DataAccessManager(new DataProvider(FileIOFor(wxFolder), null)).GeneratePDF(viewModel.DataItems.Where(d => d.Selected).ToList(), out List<string> feedback);
            Assert.Empty(feedback);
            using (var document = UglyToad.PdfPig.PdfDocument.Open(pdf))
            {
                string text = string.Join(" ", document.GetPages().Select(p => p.Text));
                // The 150-line message alone runs over more than one page, which is why at least
                // three pages are expected.
                Assert.True(document.NumberOfPages >= 3);
                Assert.Contains("EAST LVLS 320 340", text);
                Assert.Contains("TRACK 150", text);
            }
        }

        // The PDF of the selected messages goes to the shell's upload with their descriptions as link text.
        [Fact]
        public void SelectedMessagesAreUploaded()
        {
            string path = null, description = null;
            // The handler returns true and captures the path and description the view model
            // passes.
            handler.SendToUploadDocumentEvent += (u, p, d) => { path = p; description = d; return true; };
            viewModel.BuildUpViewModel();
            // Only PACOTS is selected, so only its description becomes the link text.
            viewModel.DataItems.ForEach(d => d.Selected = d.FileDescription == "PACOTS");

            viewModel.CommandUploadSelectedFilesExecute();

            Assert.Equal("PACOTS", description);
            Assert.True(File.Exists(path));
            // The PDF lands in the folder given as the second Init argument.
            Assert.Equal(Path.Combine(wxFolder, "pdf"), Path.GetDirectoryName(path));
        }

        private static FileIO FileIOFor(string folder)
        {
            var fileIO = new FileIO();
            fileIO.Init(folder, Path.Combine(folder, "pdf"), "key");
            return fileIO;
        }
    }
}
