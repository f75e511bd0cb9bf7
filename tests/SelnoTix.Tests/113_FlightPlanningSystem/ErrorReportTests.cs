/*
 * An unexpected module close is reported through the error report handler after a flight backup
 * file has been placed in a new session folder. The test then checks the record that the error
 * feedback service holds and the zip of the calculation folder that was sent with it.
 */
using System;
using System.IO;
using System.Linq;
using System.Threading;
using ASConfiguration;
using FlightPlanningSystem.ErrorReport;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Tests.ASWebServices;
using SelnoTix.Tests.DomainASLocation;
using SelnoTix.Utility.MelneVo;
using Xunit;

namespace SelnoTix.Tests.FlightPlanningSystem
{
    /// <summary>
    /// In the shared Installation collection, xUnit runs this test apart from, not in parallel
    /// with, the other tests of that collection.
    /// </summary>
    [Collection(Installation.Collection)]
    public class ErrorReportTests
    {
        // After a module closed unexpectedly, the newest calculation folder of the user (found by the account
        // named in its flight file) is zipped and sent to the error feedback service with the report's text.
        [Fact]
        public void ReportOfAClosedModuleSendsTheUsersCalculationFolder()
        {
            using (var installation = new Installation())
            {
                MelneVoLocator.Helper = new MelneVo();
                WebServiceFactoryFacade.RegisterErrorFeedbackService(StandIn.Url("ErrorFeedbackService"));
                // A session folder named by a new GUID under the PPS communications folder,
                // removed with everything in it by the finally block.
                string session = Path.Combine(EApplication.GenericInstance.ApplicationSettings.TempPPSCommunicationsFolder.Path, Guid.NewGuid().ToString());
                string backups = Directory.CreateDirectory(Path.Combine(session, "Input Data", "PPS Input backups")).FullName;
                string flight = "SK" + Guid.NewGuid().ToString("N") + ".flt";
                // The second line names the account ("Frankfurt Air") through which the handler
                // finds the user.
                File.WriteAllText(Path.Combine(backups, flight), "FLT\r\nCBUSER;Frankfurt Air\r\n");
                try
                {
                    var handler = new ErrorReportHandler();
                    var done = new ManualResetEventSlim();
                    handler.ErrorHandlingDoneEvent += args => done.Set();
                    handler.HandleErrorReport(new ErrorReportDataObject(installation.User, ErrorReportType.UnexpectedModuleClose));
                    // The handler reports completion through ErrorHandlingDoneEvent. The test
                    // waits up to 60 seconds for it and fails if it is not raised.
                    Assert.True(done.Wait(TimeSpan.FromSeconds(60)));

                    // The newest record with this report text is split on ';'. Its first field is
                    // the record ID that names the saved zip file, and its second is the user
                    // name.
                    string[] record = StandIn.Records("errors").Last(l => l.Contains("Unexpected closing of module")).Split(';');
                    Assert.Equal("pilot1", record[1]);
                    string saved = Directory.GetFiles(Path.Combine(StandIn.Folder, "data", "records"), "errorfile_" + record[0] + "_*.zip").Single();
                    // The zip has to hold the flight file under "PPS Input backups/", which shows
                    // the session folder written above was the one sent.
                    using (var zip = Ionic.Zip.ZipFile.Read(saved))
                        Assert.Contains(zip.EntryFileNames, e => e.EndsWith("PPS Input backups/" + flight));
                    File.Delete(saved);
                }
                finally
                {
                    Directory.Delete(session, true);
                }
            }
        }
    }
}
