/*
 * Tests pieces of the flight model that need no outside program or service: how flight rules file
 * levels, editing and parsing of main-log text, the even-level choice, local time text, cloning of
 * ATC item 18, main-log and FLT code maps, fuel package totals and parsing of log rows. The
 * MainLog constant feeds both the helper tests and the parser test. Each test builds its own
 * helper or parser, so no state passes between tests.
 */
using System;
using System.Linq;
using SelnoTix.Domain.ASFlight;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification.FlightRules;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.Entity.GoogleLocalTime;
using SelnoTix.Domain.ASFlight.MainLogDataHelper;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Pressure;
using Xunit;

namespace SelnoTix.Tests.DomainASFlight
{
    /// <summary>
    /// Jobs of 036 that need neither the PPS program nor a web service.
    /// </summary>
    public class FlightDomainTests
    {
        /// <summary>
        /// Lines end in CRLF and the block closes with the tag written as &lt;\MAINLOG&gt;; the
        /// helper inserts new @@ lines ahead of that closing tag.
        /// </summary>
        private const string MainLog =
            "<MAINLOG>\r\nFLIGHT LOG\r\n@@UNIQUEID 1b4e28ba-2fa1-11d2-883f-0016d3cca427\r\n@@WU LBS\r\n@@TIMEDEST 0130\r\n" +
            "@@FUELDEST 7500\r\n@@ATCFL F350\r\n@@SID DVR1A\r\n@@STARTWINERRORWARNING\r\n250 underfueled\r\n999 unknown\r\n" +
            "@@ENDWINERRORWARNING\r\n@@STARTROUTE\r\nDVR UL9 KONAN\r\n@@ENDROUTE\r\nTRIP **FUEL*** LBS \r\n<\\MAINLOG>\r\n";

        [Fact]
        public void FlightRulesFileTheLevelAsTheirRulesAsk()
        {
            var ifr = new EInstrumentalFlightRules();
            Assert.Equal("F350", ifr.FormatFlightLevel(new ASFeetFlightLevel(350)));
            // With PlainAltitude, level 50 is filed as A050, padded to three digits, while visual
            // rules give the text VFR whatever the level.
            Assert.Equal("A050", ifr.FormatFlightLevel(new ASFeetFlightLevel(50), FilingFlightLevelUnit.PlainAltitude));
            Assert.Equal("VFR", new EVisualFlightRules().FormatFlightLevel(new ASFeetFlightLevel(95)));
            // The four rules in this order give the one-letter names I, V, Y and Z.
            Assert.Equal("IVYZ", string.Concat(new EFlightRule[] { ifr, new EVisualFlightRules(), new IFRThenVFRFlightRule(), new VFRThenIFRFlightRule() }.Select(r => r.ShortName)));
        }

        [Fact]
        public void MainLogStarAndAtAtCodesAreReplaced()
        {
            var helper = new SelnoTix.Domain.ASFlight.MainLogDataHelper.MainLogDataHelper();
            // The code **FUEL*** is 9 characters long, and 7500 is expected right-aligned in a
            // field of that width: five spaces and four digits, so six spaces follow TRIP in all.
            string withFuel = helper.ReplaceStarCodeWithValue(MainLog, "**FUEL***", "7500", 9, true, out MainLogDataHelperWorkLog starLog);
            Assert.Contains("TRIP      7500 LBS", withFuel);
            Assert.Equal(1, starLog.CodeOccurrencesInSource);

            // The log has no @@SIGNEDBY line yet, so the work log reports CodeNotFound and the
            // code is added ahead of the closing tag, as the index comparison checks.
            string withSignature = helper.AddOrReplaceSingleAtAtCodeValue(withFuel, "@@SIGNEDBY", "JD", out MainLogDataHelperWorkLog atAtLog);
            Assert.Equal(EMainLogDataHelperRemarkType.CodeNotFound, atAtLog.RemarkType);
            Assert.True(withSignature.IndexOf("@@SIGNEDBY JD") < withSignature.LastIndexOf("<\\MAINLOG>"));
        }

        [Fact]
        public void MainLogValuesAndSectionsAreParsed()
        {
            var parser = new MMainLogStringParser(MainLog);
            Assert.True(parser.ParseGuid(out Guid guid));
            Assert.Equal(new Guid("1b4e28ba-2fa1-11d2-883f-0016d3cca427"), guid);
            Assert.True(parser.ParseFlightTimes(out var times));
            // @@TIMEDEST 0130 is read as hours and minutes: 1 × 60 + 30 = 90 minutes.
            Assert.Equal(90, times.DestinationTime.In<SelnoTix.Utility.ASUnits.Time.Minute>(), 3);
            Assert.True(parser.ParseFuel(MainLogCodes.FUELDEST, out ASMass tripFuel));
            Assert.Equal(7500, tripFuel.In<Pound>(), 3);
            Assert.True(parser.ParseATCFlightlevel(out ASFlightLevel level));
            Assert.Equal(350, level.Level);
            Assert.Equal("DVR UL9 KONAN", parser.GetValueFromMainlog("ROUTE", ResponseType.Section));
            Assert.Equal("DVR1A", parser.ParseSIDIdent());
            // Of the two rows in the error-warning section, only 250 maps to a known warning; the
            // 999 row adds nothing.
            Assert.Equal(new[] { PPSErrorWarning.WARN_FLIGHTPLAN_UNDERFUELED }, parser.ParseErrorWarnings().ToArray());
        }

        [Fact]
        public void EvenLevelsFollowTheTrackAndTheDepartureFir()
        {
            Assert.True(MFlightLevelCalculator.UseEvenFlightLevel(300, 0, "LPPC"));
            // Only the first argument differs from the call above, and that change alone turns the
            // answer from even to odd.
            Assert.False(MFlightLevelCalculator.UseEvenFlightLevel(120, 0, "LPPC"));
        }

        [Fact]
        public void LocalTimeAddsZoneAndDaylightOffsets()
        {
            var localTime = new LocalTime { TimezoneOffsetInSeconds = "3600", DaylightSavingsOffset = "3600" };
            // 12:00 UTC plus a 3600-second zone offset and a 3600-second daylight offset gives
            // 14:00; with neither offset set the result is N/A.
            Assert.Equal("14:00", localTime.GetLocalTimeString(new DateTime(2026, 6, 1, 12, 0, 0, DateTimeKind.Utc)));
            Assert.Equal("N/A", new LocalTime().GetLocalTimeString(DateTime.UtcNow));
        }

        [Fact]
        public void AnItem18WithTheDashPrefixKeepsItsValuesAndPrefixInItsClone()
        {
            var item18 = new SelnoTix.Domain.ASFlight.Entity.FlightATCItem18.EFlightATCItem18();
            item18.Append("-DOF/240301 RMK/TCAS");
            Assert.Equal("-DOF/240301 RMK/TCAS", item18.ToString());
            Assert.Equal(item18.ToString(), item18.Clone().ToString());
        }

        [Fact]
        public void AMainLogWithoutFltSectionKeepsNumberedCodes_AndFltListsKeepTheirSeparators()
        {
            var log = new SelnoTix.Domain.ASFlight.Entity.PPSEXE.MainLog("<MAINLOG>\r\nFLIGHT LOG\r\n@@DISTALT1 1\r\n<\\MAINLOG>\r\n");
            // The log has no FLT section, so STARTFLT stays null, yet a numbered code such as
            // @@DISTALT1 is still read.
            Assert.Null(log.STARTFLT);
            Assert.Equal("1", log.DISTALT1);
            // The FLT line is split at its first semicolon only: CREW is the key and the rest,
            // separators included, is the value.
            Assert.Equal("JD;MS", new SelnoTix.Domain.ASFlight.Entity.PPSEXE.FLTLog("CREW;JD;MS").FLTCodes["CREW"]);
        }

        [Fact]
        public void TheFuelPackageTotalsItsParts_AndANewTripFuelKeepsTheTotal()
        {
            var fuel = new SelnoTix.Domain.ASFlight.Entity.ECalculatedFuelPackage(false, false)
            {
                TaxiFuel = ASMass.Create<Pound>(200), TripFuel = ASMass.Create<Pound>(5000), ContingencyFuel = ASMass.Create<Pound>(300),
                FinalReserve = ASMass.Create<Pound>(500), ExtraFuel = ASMass.Create<Pound>(1000), Alt1Fuel = ASMass.Create<Pound>(800),
            };
            // 200 + 5000 + 300 + 500 + 1000 + 800 = 7800 pounds, so taxi fuel and Alt1Fuel both
            // count toward the total.
            Assert.Equal(7800, fuel.TotalFuel.In<Pound>(), 3);
            Assert.True(fuel.SetTripFuel(ASMass.Create<Pound>(5500), true));
            // The trip fuel rises by 500 and the call returns true, but the total stays at 7800,
            // so the rise is not added to it.
            Assert.Equal(7800, fuel.TotalFuel.In<Pound>(), 3);
        }

        [Fact]
        public void ACodeOnTheLastLineIsReplaced_AndAnOrphanLeavesLongerCodesWhole()
        {
            var helper = new SelnoTix.Domain.ASFlight.MainLogDataHelper.MainLogDataHelper();
            // The code is on the last line with no line break after it; its value is replaced and
            // the result ends with Environment.NewLine, although the input used a bare LF.
            Assert.Equal("FLIGHT LOG\n@@SIGNEDBY JD" + Environment.NewLine,
                helper.AddOrReplaceSingleAtAtCodeValue("FLIGHT LOG\n@@SIGNEDBY XX", "@@SIGNEDBY", "JD", out _));

            string text = "@@STARTWORKLOG \n@@STARTWORKLOGS 1\n";
            // There is no @@ENDWORKLOG, so only the exact start code is removed from the text;
            // @@STARTWORKLOGS, which begins with the same letters, stays whole.
            helper.GetAtAtCodeSectionContent(ref text, "@@STARTWORKLOG", "@@ENDWORKLOG", out _);
            Assert.Equal(" \n@@STARTWORKLOGS 1\n", text);
        }

        [Fact]
        public void ALogRowShorterThanItsFieldsIsRefused()
        {
            // the 40 fields of the row shown in FFlightLogElementData, one short of the 41 that it reads
            Assert.False(FFlightLogElementData.TryParse("007470;5800246;75.96337;429.531;75.96337390;2972;3691;5615;-395;1332;TULSA VOR;GBR;;;;;;;;;;;;;;;235;286;-23129;-23020;71;-393;  ;363;404;354;   0;  0;  0;", out var element));
            Assert.Null(element);
        }
    }
}
