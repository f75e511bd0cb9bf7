/*
 * Checks the remote loggers that send each entry to the error feedback service at the URL
 * StandIn.Url gives, and reads what arrived through StandIn.Records("errors"). Each record is one
 * semicolon-separated line: a leading 0, the user, the second identity field, the machine name, a
 * title (set for the debug entry and empty for the warning), the message and the application
 * field. Other tests cover how loggers are created and cached, and how level names and severities
 * map to log4net levels. The collection attribute runs these tests one at a time with the others
 * that change the same WebServiceFactoryFacade registration.
 */
using System;
using System.Linq;
using System.ServiceModel;
using ASRemoteLogging.Configuration;
using log4net.Core;
using SelnoTix.Domain.RemoteLogging.Manager;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Tests.ASWebServices;
using SelnoTix.Utility.ASErrorHandling;
using Xunit;

namespace SelnoTix.Tests.RemoteLogging
{
    [Collection("WebServiceFactories")]
    public class RemoteLogTests
    {
        /// <summary>
        /// Each test puts a fresh GUID in its text, so this filter drops records left by other
        /// tests or earlier runs.
        /// </summary>
        private static string[] Received(string text) =>
            StandIn.Records("errors").Where(l => l.Contains(text)).ToArray();

        // As 027's TrayLogUploadHandler reports an upload failure.
        [Fact]
        public void RemoteLoggerSendsEachEntryToTheErrorFeedbackService()
        {
            WebServiceFactoryFacade.RegisterErrorFeedbackService(StandIn.Url("ErrorFeedbackService"));
            string text = "Upload failed " + Guid.NewGuid();

            ASLog log = ASRemoteLogManager.Instance.GetRemoteLogger(typeof(RemoteLogTests), "pilot1", "Demo Air", "FPS 8.1");
            log.Debug(text);
            log.Warning(text + " warn");

            Assert.Equal(new[]
            {
                "0;pilot1;Demo Air;" + Environment.MachineName + ";Error report from PPS8;" + text + ";FPS 8.1",
                "0;pilot1;Demo Air;" + Environment.MachineName + ";;" + text + " warn;FPS 8.1",
            }, Received(text));
            // GetRemoteLogger returns the logger already made for this class and ignores the new
            // user and other values.
            Assert.Same(log, ASRemoteLogManager.Instance.GetRemoteLogger(typeof(RemoteLogTests), "other", "Other", "X"));
        }

        [Fact]
        public void AnExceptionIsSentAfterTheMessageAndAServiceFailureReachesTheCaller()
        {
            WebServiceFactoryFacade.RegisterErrorFeedbackService(StandIn.Url("ErrorFeedbackService"));
            string text = "Disk " + Guid.NewGuid();
            var log = ASRemoteLogManager.GetRemoteLog(typeof(RemoteLogTests), "pilot1", "Demo Air", "FPS");

            log.ErrorFormat("{0} full", text);
            log.Fatal(text, new InvalidOperationException("no space"));

            Assert.Equal(2, Received(text).Length);
            // The exception's type and message follow the message text in the same record.
            Assert.Contains(Received(text), l => l.Contains(text + " System.InvalidOperationException: no space"));

            // Nothing listens on port 1 of the loopback address, so the next send fails, and the
            // CommunicationException reaches the caller.
            WebServiceFactoryFacade.RegisterErrorFeedbackService("http://127.0.0.1:1/ErrorFeedbackService");
            Assert.ThrowsAny<CommunicationException>(() => log.Info(text));
        }

        [Fact]
        public void CreatorBuildsANewLoggerForClassesOnly()
        {
            var creator = new ASRemoteLogCreator(new ASRemoteLogConfiguration());

            Assert.NotSame(creator.CreateRemoteLog(typeof(RemoteLogTests), "u", "p", "a"), creator.CreateRemoteLog(typeof(RemoteLogTests), "u", "p", "a"));
            // The static GetRemoteLog builds a new logger on each call, unlike the instance's
            // GetRemoteLogger.
            Assert.NotSame(ASRemoteLogManager.GetRemoteLog(typeof(string), "u", "p", "a"), ASRemoteLogManager.GetRemoteLog(typeof(string), "u", "p", "a"));
            // An interface, and an enum below, is refused with a plain Exception that names the
            // type.
            var error = Assert.Throws<Exception>(() => creator.CreateRemoteLog(typeof(IDisposable), "u", "p", "a"));
            Assert.Equal("Illegal class type IDisposable specified for log creation.", error.Message);
            Assert.Throws<Exception>(() => ASRemoteLogManager.Instance.GetRemoteLogger(typeof(DayOfWeek), "u", "p", "a"));
        }

        [Fact]
        public void LevelNamesAndSeveritiesMapToLog4NetLevels()
        {
            Assert.Equal(Level.Debug, ASRemoteLogManager.StringToLevel("debugging"));
            Assert.Equal(Level.Warn, ASRemoteLogManager.StringToLevel("Warning"));
            Assert.Equal(Level.Error, ASRemoteLogManager.StringToLevel("ERR"));
            Assert.Equal(Level.Critical, ASRemoteLogManager.StringToLevel("FatalError"));
            // A name that matches no level, and null, both give Level.All.
            Assert.Equal(Level.All, ASRemoteLogManager.StringToLevel("verbose"));
            Assert.Equal(Level.All, ASRemoteLogManager.StringToLevel(null));

            // SeverityLevel.Error maps to Critical, not Error, and an undefined severity value
            // throws ArgumentException.
            Assert.Equal(Level.Critical, ASRemoteLogManager.Instance.ToLog4NetLevel(SeverityLevel.Error));
            Assert.Equal(Level.Fatal, ASRemoteLogManager.Instance.ToLog4NetLevel(SeverityLevel.Fatal));
            Assert.Equal(Level.Info, ASRemoteLogManager.Instance.ToLog4NetLevel(SeverityLevel.Information));
            Assert.Throws<ArgumentException>(() => ASRemoteLogManager.Instance.ToLog4NetLevel((SeverityLevel)99));
        }
    }
}
