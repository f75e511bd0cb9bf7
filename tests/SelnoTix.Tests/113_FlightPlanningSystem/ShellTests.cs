/*
 * Tests for the flight planning shell, each run against a fresh installation. The manager factory
 * test starts the application with the shell's factory, checks what it resolves, then restarts it
 * with the installation's factory. The cleaner test backdates items in the communications folder
 * and runs one clean-up pass by hand. The log folder test redirects the temp variable and compares
 * the resolved path. ErrorFileUploaderTests uploads a report to the error feedback service, then
 * finds the recorded line and the saved copy.
 */
using System;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using ASConfiguration;
using FlightPlanningSystem;
using SelnoTix.Domain.ASFlight.Mediator.AircraftResolvers;
using SelnoTix.Domain.ASInterfaces.DependencyInjection;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Domain.ASRWAnalysis.Manager;
using SelnoTix.Domain.Configurations.Entity.Users;
using SelnoTix.Domain.Crew;
using SelnoTix.Domain.ManagerFactory;
using SelnoTix.Domain.Users;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Tests.ASWebServices;
using SelnoTix.Tests.DomainASLocation;
using SelnoTix.Utility.ASIoUtility;
using Unity;
using Xunit;

namespace SelnoTix.Tests.FlightPlanningSystem
{
    /// <summary>
    /// xUnit runs tests that share a collection one after another, so these tests never overlap on
    /// the process-wide EApplication or on the installation's folders.
    /// </summary>
    [Collection(Installation.Collection)]
    public class ShellTests
    {
        // The shell's factory gives the application its managers: the crew and the runway analysis
        // managers through its Create methods, and the standard aircraft resolver.
        [Fact]
        public void ManagerFactoryCreatesTheUsersManagers()
        {
            using (var installation = new Installation())
            {
                try
                {
                    // StartApplication swaps the process-wide application for one built from the
                    // shell's factory, so it has to come before UserInstance, which builds the
                    // user's managers from whichever factory is current.
                    EApplication.StartApplication(new FlightPlanningSystemManagerFactory());
                    var managers = EApplication.UserInstance(installation.User);

                    Assert.IsType<MCrewManager>(managers.ResolveManager(typeof(ICrewManager)));
                    Assert.IsType<MRWAnalysisManager>(managers.ResolveManager(typeof(IMRWAnalysisManager)));
                    // The resolver is not fetched through the user's managers: the test looks for
                    // a registration in the global service locator that maps IAircraftResolver to
                    // StandardAircraftResolver.
                    Assert.Contains(ASServiceLocator.Services.Registrations, r => r.RegisteredType == typeof(IAircraftResolver) && r.MappedToType == typeof(StandardAircraftResolver));
                }
                finally
                {
                    // the running application as the installation left it, its settings read
                    EApplication.StartApplication(MManagerFactory.Instance);
                    Assert.NotNull(EApplication.GenericInstance.ApplicationSettings);
                }
            }
        }

        // A pass of the clean-up deletes the expired GUID folders and flight plan files of the
        // communications folder and keeps what is younger than 400 minutes; one cleaner per user.
        [Fact]
        public void TempFileCleanerDeletesExpiredCommunicationFiles()
        {
            using (var installation = new Installation())
            {
                // The folder is read from the running application's settings, so the test writes
                // exactly where the cleaner looks.
                string communications = EApplication.GenericInstance.ApplicationSettings.TempCommunicationsFolder.Path;
                string expired = Path.Combine(communications, Guid.NewGuid().ToString());
                string fresh = Path.Combine(communications, Guid.NewGuid().ToString());
                string expiredFlight = Path.Combine(communications, "k113-" + Guid.NewGuid().ToString("N") + ".FLT");
                Directory.CreateDirectory(expired);
                Directory.CreateDirectory(fresh);
                File.WriteAllText(expiredFlight, "FLT");
                // 401 minutes is one minute past the 400-minute limit. Both the write and creation
                // times are set, so the items count as expired whichever time the cleaner reads.
                // The fresh folder was just created, so it is about 0 minutes old.
                var old = DateTime.UtcNow.AddMinutes(-401);
                Directory.SetLastWriteTimeUtc(expired, old);
                Directory.SetCreationTimeUtc(expired, old);
                File.SetLastWriteTimeUtc(expiredFlight, old);
                File.SetCreationTimeUtc(expiredFlight, old);

                using (var cleaner = TempFileCleaner.CreateInstance(installation.User))
                {
                    // A second CreateInstance for the same user returns the same object, not a
                    // second cleaner.
                    Assert.Same(cleaner, TempFileCleaner.CreateInstance(installation.User));
                    // the timer's pass, run now instead of after a minute
                    var worker = (BackgroundWorker)typeof(TempFileCleaner).GetField("m_FileCleanerBackgroundWorker", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(cleaner);
                    // The handler is attached before RunWorkerAsync so the completion can't be
                    // missed. Wait returns false after 30 seconds, so a stuck pass fails the
                    // assert instead of hanging the run.
                    var done = new ManualResetEventSlim();
                    worker.RunWorkerCompleted += (s, e) => done.Set();
                    worker.RunWorkerAsync();
                    Assert.True(done.Wait(TimeSpan.FromSeconds(30)));
                }

                // These checks run after the using block has disposed the cleaner, once its pass
                // has completed.
                Assert.False(Directory.Exists(expired));
                Assert.False(File.Exists(expiredFlight));
                Assert.True(Directory.Exists(fresh));
                // The cleaner keeps the fresh folder, so the test deletes it itself.
                Directory.Delete(fresh);
            }
        }

        // The log folder is the LogFilePath setting with environment variables and %ApplicationName%
        // resolved, one folder per program below it.
        [Fact]
        public void LogFolderResolvesTheSettingForTheProgram()
        {
            // A new GUID folder under the system temp path makes the expected result unique to
            // this run.
            string temp = Path.Combine(Path.GetTempPath(), "p113", Guid.NewGuid().ToString("N"));
            string before = Environment.GetEnvironmentVariable("temp");
            // GetLogFilePath expands environment variables, so pointing temp at this folder fixes
            // the root of the result. If temp was unset before, the finally passes null, which
            // deletes the variable again.
            Environment.SetEnvironmentVariable("temp", temp);
            try
            {
                // Expected: the temp root, then SELNOTIX, PPS8, and FlightPlanningSystem twice.
                Assert.Equal(Path.Combine(temp, "SELNOTIX", "PPS8", "FlightPlanningSystem", "FlightPlanningSystem"), LogFileHelper.GetLogFilePath());
            }
            finally
            {
                Environment.SetEnvironmentVariable("temp", before);
            }
        }
    }

    /// <summary>
    /// This collection runs one at a time with the other tests that register service URLs on the
    /// static WebServiceFactoryFacade.
    /// </summary>
    [Collection("WebServiceFactories")]
    public class ErrorFileUploaderTests
    {
        // The error report file goes to the error feedback service in base64 chunks under a new
        // error id, and is then saved under its name.
        [Fact]
        public void ErrorFileIsUploadedInChunksAndSaved()
        {
            // The URL must be registered before the upload, because the uploader sends to whatever
            // error feedback address the facade holds.
            WebServiceFactoryFacade.RegisterErrorFeedbackService(StandIn.Url("ErrorFeedbackService"));
            string file = Path.Combine(Path.GetTempPath(), "p113", "report" + Guid.NewGuid().ToString("N") + ".zip");
            Directory.CreateDirectory(Path.GetDirectoryName(file));
            // 150000 bytes in a pattern that repeats every 251 bytes, so a chunk that is dropped,
            // repeated or out of order changes the saved file.
            var content = Enumerable.Range(0, 150000).Select(i => (byte)(i % 251)).ToArray();
            File.WriteAllBytes(file, content);
            var account = new EAccount(1, "EDDF", "Frankfurt Air", new ASDirectory(Path.GetTempPath()), false);
            var request = new ErrorFileUploadRequest
            {
                User = new EUser(1, new EUserName("FRAanna"), "s3cret", account),
                FileName = file,
                ProductName = "FPS",
                ProductVersion = "8.1",
                MachineName = Environment.MachineName,
                ErrorSubject = "Error report",
                ErrorText = "Crashed " + Guid.NewGuid(),
            };

            ErrorFileUploader.Instance().UploadErrorFile(request);

            // The line is found by the error text, which is unique because of its GUID, and split
            // on semicolons. Field 0 is the new error id, fields 1 to 4 are user name, account
            // name, machine and subject, and field 6 is product and version.
            string[] record = StandIn.Records("errors").Single(l => l.Contains(request.ErrorText)).Split(';');
            Assert.Equal(new[] { "FRAanna", "Frankfurt Air", Environment.MachineName, "Error report" }, record.Skip(1).Take(4));
            Assert.Equal("FPS v. 8.1", record[6]);
            // The saved copy's name joins the error id from field 0 with the report's own file
            // name, and its bytes must equal what was uploaded.
            string saved = Path.Combine(StandIn.Folder, "data", "records", "errorfile_" + record[0] + "_" + Path.GetFileName(file));
            Assert.Equal(content, File.ReadAllBytes(saved));
            // Only the local report is removed; the recorded line and the saved copy stay.
            File.Delete(file);
        }
    }
}
