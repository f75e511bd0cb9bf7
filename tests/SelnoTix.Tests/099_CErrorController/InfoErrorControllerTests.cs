using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Threading;
using ASConfiguration;
using CErrorController;
using CErrorController.Events;
using Microsoft.Win32;
using SelnoTix.Domain.Configurations.Mediator.Settings;
using SelnoTix.Domain.ManagerFactory;
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using SelnoTix.Utility.ASErrorHandling;
using Xunit;
using static CErrorController.CInfoErrorController;

namespace SelnoTix.Tests.ErrorController
{
    /// <summary>
    /// The banner hub reads its timeout from the application settings when it is first used: an
    /// installation without InfoWarningBannerAutoTimeoutSeconds is written to the registry, the
    /// application started, the hub built, and the installation removed again.
    /// </summary>
    public class BannerHubStart
    {
        private const string Vendor = @"SOFTWARE\SELNOTIX";

        public BannerHubStart()
        {
            bool userVendorKeyExisted;
            using (RegistryKey key = Registry.CurrentUser.OpenSubKey(Vendor))
                userVendorKeyExisted = key != null;
            string shared = Path.Combine(Path.GetTempPath(), "p099", Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(shared);
            using (RegistryKey root = Registry.LocalMachine.CreateSubKey(Vendor))
            {
                root.SetValue("CurrentVersion", "8.0");
                using (RegistryKey install = root.CreateSubKey(@"8.0\InstallRoot"))
                    install.SetValue("SharedDataPath", shared);
                using (RegistryKey border = root.CreateSubKey(@"8.0\Common\Border\1"))
                {
                    border.SetValue("Name", "World");
                    border.SetValue("ConnectionString", "Data Source=.;Initial Catalog=Border");
                    border.SetValue("ValidFrom", "2020-01-01");
                }
                using (RegistryKey intersection = root.CreateSubKey(@"8.0\Common\BorderIntersection\1"))
                {
                    intersection.SetValue("Name", "World");
                    intersection.SetValue("Directory", "GIS");
                    intersection.SetValue("ConnectionString", "Data Source=.;Initial Catalog=GIS");
                }
            }
            Registry.CurrentUser.CreateSubKey(Vendor + @"\Users").Dispose();
            try
            {
                // The factory finds the settings manager among the loaded assemblies; its walk of the
                // referenced ones misses an assembly that the first scan loaded on the way.
                typeof(MSettingsManager).Assembly.GetName();
                EApplication.StartApplication(new MManagerFactory());
                Assert.NotNull(Instance);
            }
            finally
            {
                EApplication.StartApplication(MManagerFactory.Instance);
                Registry.LocalMachine.DeleteSubKeyTree(Vendor, false);
                Registry.CurrentUser.DeleteSubKeyTree(userVendorKeyExisted ? Vendor + @"\Users" : Vendor, false);
                Directory.Delete(shared, true);
            }
        }
    }

    [Collection("Test collection for SelnoTix.Tests.ConfigurationsFoundation.RegistrySettingsTests")]
    public class InfoErrorControllerTests : IClassFixture<BannerHubStart>
    {
        // A banner of the program's views; the sweep notifies it from its own thread.
        class Banner : IObserver
        {
            private readonly List<EventArgs> r_Got = new List<EventArgs>();
            public Action<EventArgs> OnUpdate = args => { };
            public List<EventArgs> Got { get { lock (r_Got) return r_Got.ToList(); } }
            public bool Update(ISubject source, IEvent raisedEvent, EventArgs args = null)
            {
                lock (r_Got) r_Got.Add(args);
                OnUpdate(args);
                return true;
            }
            public void OnExceptionoccurred(ASException ex) { }
        }

        private static IEnumerable<Guid> Handled(Banner banner) => banner.Got.OfType<InfoErrorHandled>().Select(h => h.Guid);
        private static IEnumerable<ASErrorMessage> Messages(Banner banner) => banner.Got.OfType<InfoErrorEventArgs>().Select(e => e.Message);

        [Fact]
        public void PostedWarningReachesTheWarningBanner()
        {
            var banner = new Banner();
            var sender = Guid.NewGuid();
            Instance.Subscribe(banner, WarningAvailable);
            Guid id = Instance.SendMessage(ErrorLevel.WARNING, "Check the fuel", sender);
            try
            {
                ASErrorMessage message = Assert.Single(Messages(banner));
                Assert.Equal(id, message.InfoErrorIdent);
                Assert.Equal(SeverityLevel.Warning, message.SeverityLevel);
                Assert.Equal("Check the fuel", message.ErrorString);
                Assert.Equal(sender, message.SenderId);
            }
            finally
            {
                Instance.Unsubscribe(banner);
                Instance.RemoveNotification(id);
            }
        }

        [Fact]
        public void LateSubscribersGetTheStoredMessagesOfTheirLevel()
        {
            Guid info = Instance.SendMessage(ErrorLevel.Information, "Airport saved");
            Guid critical = Instance.SendMessage(ErrorLevel.Critical, "No route");
            var infoBanner = new Banner();
            var allBanner = new Banner();
            try
            {
                Instance.Subscribe(infoBanner, InformationAvailable);
                Assert.Equal(new[] { info }, Messages(infoBanner).Select(m => m.InfoErrorIdent));

                // Subscribed to every event, a banner gets the stored messages of all levels.
                Instance.Subscribe(allBanner);
                Assert.Equal(new[] { info, critical }, Messages(allBanner).Select(m => m.InfoErrorIdent));
            }
            finally
            {
                Instance.Unsubscribe(infoBanner);
                Instance.Unsubscribe(allBanner);
                Instance.RemoveNotification(info);
                Instance.RemoveNotification(critical);
            }
        }

        [Fact]
        public void DismissedMessagesAreReportedOnce()
        {
            var banner = new Banner();
            Instance.Subscribe(banner, UserHandled);
            Instance.Subscribe(banner, InformationAvailable);
            try
            {
                Guid id = Instance.SendMessage(ErrorLevel.Info, "Flight level changed");
                Instance.RemoveNotification(id);
                Instance.RemoveNotification(id);
                Assert.Equal(new[] { id }, Handled(banner));

                // A banner that dismisses while it is being notified: the removal waits for the send.
                banner.OnUpdate = args => { if (args is InfoErrorEventArgs shown) Instance.UserHandledNotification(shown.Message.InfoErrorIdent); };
                Guid second = Instance.SendMessage(ErrorLevel.Information, "OAT below limit");
                Assert.Equal(new[] { id, second }, Handled(banner));
                Assert.IsType<InfoErrorHandled>(banner.Got.Last());
            }
            finally
            {
                Instance.Unsubscribe(banner);
            }
        }

        [Fact]
        public void InformationExpiresAfterTheDefaultTimeoutCriticalStays()
        {
            var banner = new Banner();
            Instance.Subscribe(banner, UserHandled);
            Guid info = Instance.SendMessage(ErrorLevel.Information, "Weather updated");
            Guid critical = Instance.SendMessage(ErrorLevel.Critical, "Calculation failed");
            try
            {
                // Default 10 s timeout, swept every 10 s: gone after 10 to 20 s.
                var clock = Stopwatch.StartNew();
                while (!Handled(banner).Contains(info) && clock.Elapsed < TimeSpan.FromSeconds(30))
                {
                    Thread.Sleep(200);
                }
                Assert.Contains(info, Handled(banner));
                Assert.True(clock.Elapsed >= TimeSpan.FromSeconds(9), clock.Elapsed.ToString());
                Assert.DoesNotContain(critical, Handled(banner));
            }
            finally
            {
                Instance.Unsubscribe(banner);
                Instance.RemoveNotification(critical);
            }
        }
    }
}
