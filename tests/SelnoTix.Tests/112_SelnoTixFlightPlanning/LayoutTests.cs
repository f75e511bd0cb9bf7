using System;
using System.IO;
using SelnoTix.FlightPlanning.Layout;
using SelnoTix.FlightPlanning.Layout.DataModel;
using SelnoTix.Tests.MelneVoVersion;
using SelnoTix.Utility.MelneVo;
using Xunit;

namespace SelnoTix.Tests.FlightPlanning
{
    /// <summary>
    /// Screen layouts of the flight view, kept as *.Layout files in the layout folder, joined as
    /// FlightPlanningModule.InitializeModule joins them. Runs in a started program's domain, as the layout
    /// files carry the program's version.
    /// </summary>
    public class LayoutTests
    {
        [Fact]
        public void BuiltInLayoutFitsTheScreenAndASavedLayoutBecomesTheActiveOne()
        {
            var folder = Path.Combine(Path.GetTempPath(), "k112-layouts-" + Guid.NewGuid().ToString("N"));
            var host = HostDomain.Start();
            host.SetData("folder", folder);
            host.DoCallBack(SaveAndReopen);
            Assert.Contains("Orientation=\"Vertical\"", (string)host.GetData("small"));
            Assert.Contains("Mine", (string)host.GetData("reopened"));
            Assert.True(File.Exists(Path.Combine(folder, "Big Screen.Layout")));
            Assert.Contains("8.4.2", File.ReadAllText(Path.Combine(folder, "Mine.Layout")));
            AppDomain.Unload(host);
        }

        // Under a culture whose upper case of "i" is not "I" (Turkish), a first start on a big screen still
        // finds the built-in big screen layout.
        [Fact]
        public void BigScreenLayoutIsFoundUnderATurkishCulture()
        {
            var folder = Path.Combine(Path.GetTempPath(), "k112-layouts-" + Guid.NewGuid().ToString("N"));
            var host = HostDomain.Start();
            host.SetData("folder", folder);
            host.DoCallBack(OpenOnABigScreenInTurkish);
            Assert.Contains("Orientation=\"Horizontal\"", (string)host.GetData("big"));
            AppDomain.Unload(host);
        }

        static void OpenOnABigScreenInTurkish()
        {
            MelneVoLocator.Helper = new MelneVo();
            var culture = System.Threading.Thread.CurrentThread.CurrentCulture;
            System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("tr-TR");
            try
            {
                var handler = Open((string)AppDomain.CurrentDomain.GetData("folder"), out _);
                handler.LayoutReadyToApply += xml => AppDomain.CurrentDomain.SetData("big", xml);
                handler.SetInitialLayout(1080, 1920);
            }
            finally
            {
                System.Threading.Thread.CurrentThread.CurrentCulture = culture;
            }
        }

        static LayoutHandler Open(string folder, out DataAccessManager dataAccessManager)
        {
            var dataProvider = new DataProvider(new FileIO());
            dataProvider.Init(folder);
            dataAccessManager = new DataAccessManager(dataProvider);
            return new LayoutHandler(dataAccessManager);
        }

        static void SaveAndReopen()
        {
            MelneVoLocator.Helper = new MelneVo();
            var folder = (string)AppDomain.CurrentDomain.GetData("folder");

            var handler = Open(folder, out var dataAccessManager);
            string applied = null;
            handler.LayoutReadyToApply += xml => applied = xml;
            handler.SetInitialLayout(600, 800);
            AppDomain.CurrentDomain.SetData("small", applied);

            // What LayoutHandler.SaveCapturedLayout saves through (its banner needs a started application).
            dataAccessManager.SaveLayout("Mine", "<Layout><Item Name=\"Mine\" Visibility=\"Visible\" /></Layout>", out _);

            var reopened = Open(folder, out _);
            reopened.LayoutReadyToApply += xml => applied = xml;
            reopened.SetInitialLayout(1920, 1080);
            AppDomain.CurrentDomain.SetData("reopened", applied);
        }
    }
}
