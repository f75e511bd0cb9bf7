/*
 * Binds in-memory keys to PPS8Configuration and checks what the model derives from raw strings:
 * CSV visibility switches, hour lists, time spans, flags and enum parses. The last test uses
 * WebAPISettingsCacher directly. It writes through one instance and reads through another on the
 * same folder.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Microsoft.Extensions.Configuration;
using SelnoTix.Business.Configuration.Model;
using SelnoTix.Business.Configuration.Providers.WebAPISettingsProvider;
using SelnoTix.Configuration.Contracts.PPS.Printer;
using Xunit;

namespace SelnoTix.Tests.BusinessConfiguration
{
    public class SettingsModelTests
    {
        /// <summary>
        /// Builds a throwaway configuration from the dictionary, so any key it leaves out binds to
        /// the model's default.
        /// </summary>
        static PPS8Configuration Bind(Dictionary<string, string> keys) =>
            new ConfigurationBuilder().AddInMemoryCollection(keys).Build().Get<PPS8Configuration>();

        [Fact]
        public void DataEditorCsvVisibilityFollowsTheFileNamesSwitch()
        {
            var features = Bind(new Dictionary<string, string>
            {
                ["Features:IsUserNavCsvVisible"] = "0",
                ["Features:IsIndexCsvVisible"] = "1",
                ["Features:IsCrewCsvVisible"] = "2",
            }).Features;
            // Switch 0 hides UserNav.CSV but leaves it editable. 1 shows index.csv and 2 hides
            // crew.csv. File names match regardless of case.
            Assert.False(features.IsDataEditorCsvVisible("UserNav.CSV"));
            Assert.True(features.IsDataEditorCsvEditable("usernav.csv"));
            Assert.True(features.IsDataEditorCsvVisible("index.csv"));
            Assert.False(features.IsDataEditorCsvVisible("crew.csv"));
            // A name with no switch is not visible.
            Assert.False(features.IsDataEditorCsvVisible("nosuch.csv"));
        }

        [Fact]
        public void ScheduledFlightPlanningAndPrintingKeysBindToTheTypedModel()
        {
            var config = Bind(new Dictionary<string, string>
            {
                ["ScheduledFlightPlanning:UploadHours"] = "ALL",
                ["ScheduledFlightPlanning:LatestUpdateMinutes"] = "90",
                ["ScheduledFlightPlanning:OptimizeRouteHours"] = "6,x,18",
                ["ScheduledFlightPlanning:ATCFilingHoursPriorSTD"] = "3",
                ["ScheduledFlightPlanning:AllowPaxOffload"] = "True",
                ["ScheduledFlightPlanning:AllowCargoOffload"] = "1",
                ["ScheduledFlightPlanning:PaxDifference"] = "x",
                ["ScheduledFlightPlanning:UseRouteFromType"] = "dynamicandcompany",
                ["Printing:Landscape:FontSize"] = "9",
            });
            var sfp = config.ScheduledFlightPlanning;
            // With 90 minutes as the latest update, ALL expands to the hours 1 through 23.
            Assert.Equal(Enumerable.Range(1, 23).Select(h => TimeSpan.FromHours(h)), sfp.UploadHoursTimeSpanList);
            // The unparseable x is dropped, leaving 6 and 18.
            Assert.Equal(new[] { TimeSpan.FromHours(6), TimeSpan.FromHours(18) }, sfp.OptimizeRouteHoursTimeSpanList);
            Assert.Equal(TimeSpan.FromMinutes(90), sfp.LatestUpload);
            Assert.Equal(TimeSpan.FromHours(3), sfp.ATCFilingHoursPriorSTDTimeSpan);
            Assert.True(sfp.AllowPaxOffloadBool);
            // "True" binds true, while "1" binds false for cargo offload.
            Assert.False(sfp.AllowCargoOffloadBool);
            // The unparseable x becomes 0.
            Assert.Equal(0, sfp.PaxDifferenceInt);
            // "dynamicandcompany" parses regardless of case, and the alternate route type, which
            // is not given, falls back to Company.
            Assert.Equal(TypeOfUseRouteFromSettings.DynamicAndCompany, sfp.UseRouteFromTypeType);
            Assert.Equal(TypeOfUseRouteFromSettings.Company, sfp.UseAlternateRouteFromTypeType);
            Assert.Equal(9, config.Printing.Landscape.FontSize);
        }

        [Fact]
        public void FplVerCodesMatchWholeAndUploadHoursCountWholeDays()
        {
            var config = Bind(new Dictionary<string, string>
            {
                ["StamData:FPLVer"] = "OPTFL NHL2",
                ["ScheduledFlightPlanning:UploadHours"] = "ALL",
                ["ScheduledFlightPlanning:LatestUpdateMinutes"] = "1500",
            });
            // The whole word NHL2 sets only DoNotShowTwoHorisontalLines and not
            // DoNotShowHorisontalLines.
            Assert.True(config.StamData.DoNotShowTwoHorisontalLines);
            Assert.False(config.StamData.DoNotShowHorisontalLines);
            // 1500 minutes is 25 hours, more than a whole day, and the ALL list comes out empty,
            // while 90 minutes gave 1 to 23.
            Assert.Empty(config.ScheduledFlightPlanning.UploadHoursTimeSpanList);
        }

        [Fact]
        public void OfflineCacheKeepsWebApiSettingsAcrossInstancesUntilTheyExpire()
        {
            var folder = Path.Combine(Path.GetTempPath(), "p059", Guid.NewGuid().ToString("N"));
            // The first instance writes and is discarded. A second instance on the same folder
            // reads FontSize 11 back.
            new WebAPISettingsCacher<PrinterSettingsContract>(folder, TimeSpan.FromHours(24))
                .CacheData(new PrinterSettingsContract { PortraitPrinter = new PrinterSettings { FontSize = 11 } });
            Assert.Equal(11, new WebAPISettingsCacher<PrinterSettingsContract>(folder, TimeSpan.FromHours(24)).RetrieveData().PortraitPrinter.FontSize);

            // A negative lifetime makes the data expired as soon as it is written, so RetrieveData
            // returns null.
            var expired = new WebAPISettingsCacher<PrinterSettingsContract>(folder, TimeSpan.FromMilliseconds(-1));
            expired.CacheData(new PrinterSettingsContract());
            Assert.Null(expired.RetrieveData());
        }
    }
}
