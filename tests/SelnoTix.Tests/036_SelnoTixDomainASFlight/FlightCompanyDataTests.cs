/*
 * Tests of a flight specification for an installed user and of the account's company data. Each
 * company-data test writes semicolon-separated files into the account with
 * InstalledFlight.WriteAccountFile, usually with a header row first. It then asks a manager from
 * EApplication.DefaultUserInstance, a completion engine, or a matcher built directly from entity
 * rows. The MEL and filler tests also calculate the flight through CalculatedFlight before
 * checking what the fillers and parser do with the log. Each test works on its own
 * InstalledFlight, disposed at the end of its using block.
 */
using System;
using System.ComponentModel;
using System.Linq;
using ASConfiguration;
using SelnoTix.Domain.ASFlight.Entity.FlightATCCallsign;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.Ressources;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Tests.DomainASLocation;
using SelnoTix.Tests.NavigationDataManager;
using Xunit;

namespace SelnoTix.Tests.DomainASFlight
{
    /// <summary>
    /// Jobs of 036 on a flight of an installed user: the flight specification and the company data of the account.
    /// </summary>
    [Collection(Installation.Collection)]
    public class FlightCompanyDataTests
    {
        [Fact]
        public void AFlightOfTheUserValidatesAndNamesItself()
        {
            using (var installed = new InstalledFlight())
            {
                // Although Guid.Empty is passed, the flight ends up with a non-empty Gufi. With no
                // departure airport yet, the DepartureAirport error is the missing-ADEP text.
                var flight = new EFlightSpecification(installed.Installation.User, Guid.Empty);
                Assert.NotEqual(Guid.Empty, flight.Gufi);
                Assert.Equal(Strings.Flight_Error_MissingADEP, flight.GetValidationError("DepartureAirport"));

                flight.DepartureTime = Nav2.ValidTime;
                flight.DepartureAirport = installed.Airport("EDDF");
                flight.DestinationAirport = installed.Airport("EDDM");
                // The colon makes this flight number invalid, which the FLTNumber check below
                // expects.
                flight.FLTNumber = "SK12:3";

                Assert.NotNull(flight.GetFlightRouteController(flight.DepartureAirport, flight.DestinationAirport));
                // Through IDataErrorInfo, a valid property reports null rather than an empty
                // string.
                Assert.Null(((IDataErrorInfo)flight)["DestinationAirport"]);
                Assert.Equal(Strings.Flight_Error_FLTNumerContainsInvalidCharacters, flight.GetValidationError("FLTNumber"));
                // The default file name is built from the departure, the destination, the
                // departure date and time, and then a bracketed part.
                Assert.StartsWith("EDDF - EDDM - 20240301 - 1200 [", flight.CreateDefaultFilename());

                // a manual fuel value is told to the flight's listeners, and a load type names its kind
                flight.AircraftState = new SelnoTix.Domain.Aircraft.Entity.EFBOAircraft().CreateStateObject();
                // With the transaction controller set, the change notification below is raised.
                flight.TransactionController = new SelnoTix.Utilities.ASDesignPatterns.TransactionControl.ASInotifyEnabledTransactionController();
                var changed = new System.Collections.Generic.List<string>();
                flight.PropertyChanged += (s, e) => changed.Add(e.PropertyName);
                flight.ManualFuel = SelnoTix.Utility.ASUnits.ASMass.ASMass.Create<SelnoTix.Utility.ASUnits.ASMass.Pound>(5000);
                // Equal with a one-element array means ManualFuel is raised once, and no other
                // property is reported.
                Assert.Equal(new[] { "ManualFuel" }, changed);
                Assert.Equal(ELoadTypes.Payload, new SelnoTix.Domain.ASFlight.Entity.FlightLoad.EPayloadType().Type());
            }
        }

        [Fact]
        public void CallsignRowsMatchOnFlightNumberDayAndDeparture()
        {
            var rows = new[]
            {
                new EATCCallsign { CommercialFlightNumber = "SK123", ATCCallsign = "SAS9X", Weekdays = new System.Collections.Generic.List<DayOfWeek> { DayOfWeek.Monday } },
                new EATCCallsign { CommercialFlightNumber = "SK123", ATCCallsign = "SAS7F", Weekdays = new System.Collections.Generic.List<DayOfWeek> { DayOfWeek.Friday } },
                new EATCCallsign { CommercialFlightNumber = "SK999", ATCCallsign = "SAS1" },
            };
            // The Monday row drops out on its weekday and the third row on its flight number,
            // leaving only the Friday row.
            var friday = new ATCCallSignSpecification("SK123", "EDDF", new DateTime(2024, 3, 1, 12, 0, 0), null);
            Assert.Equal(new[] { "SAS7F" }, new EATCCallsignMatcher(rows).GetATCCallsigns(friday).Select(r => r.ATCCallsign));
        }

        [Fact]
        public void CallsignCsvReplacesTheFlightNumberPattern()
        {
            using (var installed = new InstalledFlight())
            {
                // The "$SK;$SAS" row swaps the prefix: SK123 becomes SAS123 when leaving EDDF.
                // From EDDM the row does not apply, and the flight number itself comes back.
                installed.WriteAccountFile("callsign.csv", "FLTNO;CALLSIGN;DAYS;FROM;TO;ADEP;COMMENT", "$SK;$SAS;;;;EDDF;scandinavian");
                var manager = EApplication.DefaultUserInstance.ATCCallsignManager;
                Assert.Equal("SAS123", manager.GetATCCallsign(new ATCCallSignSpecification("SK123", "EDDF", Nav2.ValidTime, null)));
                Assert.Equal("SK123", manager.GetATCCallsign(new ATCCallSignSpecification("SK123", "EDDM", Nav2.ValidTime, null)));
            }
        }
    

        [Fact]
        public void StandardAlternatesComeFromTheDestinationsActiveRow()
        {
            using (var installed = new InstalledFlight())
            {
                // Of the two EDDM rows only the one marked Y is active; its space-separated list
                // "EDDF egll" gives EDDF and EGLL, upper-cased. The EGLL row is for another
                // destination.
                installed.WriteAccountFile("stdalt.csv", "EDDM;EDDF egll;Y;;;;;;;;", "EDDM;EKCH;N;;;;;;;;", "EGLL;KJFK;Y;;;;;;;;");
                var flight = installed.Flight();
                var proposals = EApplication.DefaultUserInstance.StandardAlternateManager.GetStandardAlternateAirports(flight).ToList();
                Assert.Equal(new[] { "EDDF", "EGLL" }, proposals.Single().AlternateAirports.Select(a => a.Identifier));
            }
        }

        [Fact]
        public void TaxiRowsOfTheAirportsGiveTaxiOutAndIn()
        {
            using (var installed = new InstalledFlight())
            {
                installed.WriteAccountFile("taxi.csv", "APT;TYPE;FUELOUT;TIMEOUT;FUELIN;TIMEIN;RWY;FROMTIME;TOTIME;FROMDATE;TODATE;LANDING;TAKEOFF",
                    "EDDF;;300;15;120;6;;;;;;Y;Y", "EDDM;;250;12;100;5;;;;;;Y;Y", "EDDM;;999;99;999;99;;;;;;N;N");
                var flight = installed.Flight();
                var taxi = (SelnoTix.Domain.ASFlight.Mediator.MTaxiManager)EApplication.DefaultUserInstance.TaxiManager;
                Assert.Equal(300, taxi.GetDepartureTaxi(flight).Single().FuelOut);
                // Departure taxi fuel out is 300 (EDDF), and destination taxi time in is 5 (the
                // active EDDM row).
                Assert.Equal(5, taxi.GetDestinationTaxi(flight).Single().TimeIn);
            }
        }
    

        [Fact]
        public void AircraftConfigurationOfTheTypeAndAirportsGivesTheDefaults()
        {
            using (var installed = new InstalledFlight())
            {
                installed.WriteAccountFile("acconfig.csv", "TYPE;FLT;ADEP;ADES;DAYS;FROM;TO;CONFIG;PAX;CARGO;ROUTE;PAYLOAD;TEXT;MTOM;MLM;PROFILE;TAILS",
                    "B738;;EGLL;EDDM;;;;7;90;;;;;;;;", "B738;;EDDF;EDDM;;;;8;150;;;;;;;;");
                var flight = installed.Flight();
                flight.AircraftState = installed.Aircraft().CreateStateObject();
                // as a program's manager factory makes it (113 FlightPlanningSystemManagerFactory)
                var manager = SelnoTix.Domain.ASFlight.Mediator.MFlightDefaultAircraftConfigurationManager.CreateManagerInstance(
                    EApplication.DefaultUserInstance, SelnoTix.Domain.ASFlight.FlightCalculation.PPSCalcUploadType.PPS8);
                var configuration = manager.GetDefaultAircraftConfiguration(flight);
                Assert.Equal(8, configuration.AircraftConfigurationId);
                Assert.Equal(150, manager.GetStandardPax(configuration));
            }
        }
    
        [Fact]
        public void PreFillersCompleteTheFlightFromTheAccountsFiles()
        {
            using (var installed = new InstalledFlight())
            {
                installed.WriteAccountFile("callsign.csv", "FLTNO;CALLSIGN;DAYS;FROM;TO;ADEP;COMMENT", "$SK;$SAS;;;;EDDF;scandinavian");
                installed.WriteAccountFile("stdalt.csv", "EDDM;EDDF egll;Y;;;;;;;;");
                // CalculatedFlight.Flight sets FLTNumber SK123, which the callsign row turns into
                // SAS123.
                var flight = CalculatedFlight.Flight(installed);
                var engine = new SelnoTix.Domain.ASFlight.Entity.FlightSpecification.DataFilling.FlightDataCompletionEngine(installed.Installation.User);
                engine.AddFiller(SelnoTix.Domain.ASFlight.Entity.FlightSpecification.DataFilling.FillerDataTypes.CallSign);
                engine.AddFiller(SelnoTix.Domain.ASFlight.Entity.FlightSpecification.DataFilling.FillerDataTypes.StandardAlternate);
                engine.PreFillData(flight);
                Assert.Equal("SAS123", flight.ATCCallsign);
                // ALT1 is the first alternate of the EDDM row.
                Assert.Equal("EDDF", flight.ALT1.Identifier);
            }
        }

        [Fact]
        public void AFillerWhoseCompanyDataIsMissingIsReportedAndLeftOut()
        {
            using (var installed = new InstalledFlight())
            {
                var engine = new SelnoTix.Domain.ASFlight.Entity.FlightSpecification.DataFilling.FlightDataCompletionEngine(installed.Installation.User);
                var errors = new System.Collections.Generic.List<string>();
                // The handler records each failing data type by name.
                engine.DataLoadError += (sender, e) => errors.Add(e.DataType.ToString());
                // no stdfuel.csv in the account
                engine.AddFiller(SelnoTix.Domain.ASFlight.Entity.FlightSpecification.DataFilling.FillerDataTypes.FuelPolicy);
                // The error is raised while the filler is being added, before any flight is
                // filled.
                Assert.Equal(new[] { "FuelPolicy" }, errors);
                // PreFillData still runs without throwing once the failing filler has been left
                // out.
                engine.PreFillData(installed.Flight());
            }
        }

        // After the calculation, as 110's auto-dispatch asks for them, the route filler checks the flight's
        // routes against the MEL's maximum flight level, and the CSV data filler writes the flight's FMS upload choice
        // into the main log.
        [Fact]
        public void TheRouteFillerChecksTheRoutesAgainstTheMel_AndTheCSVDataFillerSetsTheFMSFlag()
        {
            using (var installed = new InstalledFlight())
            {
                var row = new string[27];
                row[0] = "21-1"; row[1] = "Y"; row[4] = "OY-FBO"; row[5] = "250"; row[25] = "pack inop"; row[26] = "Air pack 1";
                // The header names the columns C0 to C26. The row carries item 21-1, Y, the tail
                // OY-FBO that CalculatedFlight.Flight gives its aircraft, the value 250, and two
                // texts.
                installed.WriteAccountFile("mel.csv", string.Join(";", Enumerable.Range(0, 27).Select(i => "C" + i)), string.Join(";", row));
                var flight = CalculatedFlight.Flight(installed);
                var engine = new SelnoTix.Domain.ASFlight.Entity.FlightSpecification.DataFilling.FlightDataCompletionEngine(installed.Installation.User);
                engine.AddFiller(SelnoTix.Domain.ASFlight.Entity.FlightSpecification.DataFilling.FillerDataTypes.Mel);
                engine.PreFillData(flight);
                Assert.Equal(250, flight.MelSpecification.MaxFlightLevel.Value);
                // Prefilling sets only the MEL maximum level; the destination route check stays
                // empty until the route filler runs.
                Assert.Null(flight.MelSpecification.MaxDestRouteFlightLevel);

                var route = SelnoTix.Domain.ASFlight.ExtensionMethods.FlightRouteExtensionMethods.CreateCustomFlightRoute(flight, "FFM UL975 TABUM", null, null, null, "Custom 1", null, "", "Custom");
                flight.FlightRoute = route;
                var log = CalculatedFlight.Calculate(flight, route);
                // The route filler runs after the calculation, with the flight's route set.
                engine.GetAndFillData(SelnoTix.Domain.ASFlight.Entity.FlightSpecification.DataFilling.FillerDataTypes.FlightRouteFiller, flight);
                Assert.Equal("FFM UL975 TABUM", flight.MelSpecification.MaxDestRouteFlightLevel.Value);
                // The route is recorded under its ATC string and flagged invalid; the flight is at
                // FL350, above the MEL maximum of 250.
                Assert.False(flight.MelSpecification.MaxDestRouteFlightLevel.Valid);

                log.MainLogContent.MainlogFileContent += "FMSUPLOAD;0\r\n";
                flight.ShouldUploadFMS = true;
                engine.GetAndFillData(SelnoTix.Domain.ASFlight.Entity.FlightSpecification.DataFilling.FillerDataTypes.CSVDataFiller, flight, log);
                // The filler rewrites the appended FMSUPLOAD;0 line to FMSUPLOAD;1, matching
                // ShouldUploadFMS.
                Assert.EndsWith("FMSUPLOAD;1\r\n", log.MainLogContent.MainlogFileContent);
            }
        }

        [Fact]
        public void AnActiveMelItemOfTheTailLimitsTheFlightLevel()
        {
            using (var installed = new InstalledFlight())
            {
                var row = new string[27];
                row[0] = "21-1"; row[1] = "Y"; row[4] = "OY-FBO"; row[5] = "250"; row[25] = "pack inop"; row[26] = "Air pack 1";
                var other = (string[])row.Clone();
                // The copied row differs in its item, its tail OY-KAA and its value 100.
                other[0] = "30-2"; other[4] = "OY-KAA"; other[5] = "100";
                installed.WriteAccountFile("mel.csv", string.Join(";", Enumerable.Range(0, 27).Select(i => "C" + i)), string.Join(";", row), string.Join(";", other));
                var flight = CalculatedFlight.Flight(installed);
                EApplication.DefaultUserInstance.MelManager.Recalculate(flight, false);
                Assert.Equal(250, flight.MelSpecification.MaxFlightLevel.Value);
                // Only the item for the flight's tail applies, so the level is 250, not 100.
                Assert.Equal(new[] { "21-1" }, flight.MelSpecification.MelLimitations.Select(l => l.MelItemNo));
            }
        }

        // Of two active items of the tail, the stricter (lower) take-off and landing mass limits apply.
        [Fact]
        public void TwoActiveMelItemsGiveTheLowerMassLimits()
        {
            using (var installed = new InstalledFlight())
            {
                var row = new string[27];
                row[0] = "21-1"; row[1] = "Y"; row[4] = "OY-FBO"; row[6] = "60000"; row[7] = "50000";
                var other = (string[])row.Clone();
                // Both rows are for the same tail: take-off 60000 against 58000, landing 50000
                // against 52000.
                other[0] = "30-2"; other[6] = "58000"; other[7] = "52000";
                installed.WriteAccountFile("mel.csv", string.Join(";", Enumerable.Range(0, 27).Select(i => "C" + i)), string.Join(";", row), string.Join(";", other));
                var flight = CalculatedFlight.Flight(installed);
                EApplication.DefaultUserInstance.MelManager.Recalculate(flight, false);
                Assert.Equal(58000, flight.TakeOffMassLimitMel.In(flight.Aircraft.Type.WeightUnit), 3);
                // The lower value of each pair wins: 58000 for take-off and 50000 for landing, in
                // the type's weight unit.
                Assert.Equal(50000, flight.LandingMassLimitMel.In(flight.Aircraft.Type.WeightUnit), 3);
            }
        }

        // The flight's calculation takes the lower MEL level as its limit; the flight's RAD level limit stays as it is
        [Fact]
        public void AnMelLevelBelowTheRadLimitLeavesTheRadLimitAsItIs()
        {
            using (var installed = new InstalledFlight())
            {
                var row = new string[27];
                row[0] = "21-1"; row[1] = "Y"; row[4] = "OY-FBO"; row[5] = "250"; row[25] = "pack inop"; row[26] = "Air pack 1";
                installed.WriteAccountFile("mel.csv", string.Join(";", Enumerable.Range(0, 27).Select(i => "C" + i)), string.Join(";", row));
                var flight = CalculatedFlight.Flight(installed);
                EApplication.DefaultUserInstance.MelManager.Recalculate(flight, false);
                Assert.Equal(250, flight.MelSpecification.MaxFlightLevel.Value);
                // as the level calculator sets it from a RAD entry of the city pair
                flight.RADFlightLevelLimit = new SelnoTix.Domain.ASNAV.ERADFLLimit { Annex = "2B", DepList = "EDDF", DestList = "EDDM", Flightlevel = new SelnoTix.Utility.ASUnits.Pressure.ASFeetFlightLevel(300) };

                var route = SelnoTix.Domain.ASFlight.ExtensionMethods.FlightRouteExtensionMethods.CreateCustomFlightRoute(flight, "FFM UL975 TABUM", null, null, null, "Custom 1", null, "", "Custom");
                var log = CalculatedFlight.Calculate(flight, route);
                // After the calculation the RAD limit is still 300, above the MEL's 250.
                Assert.Equal(300, flight.RADFlightLevelLimit.Flightlevel.Level);

                // a type without a maximum level (no default cruise profile, none set) takes the calculation as well
                var type = (SelnoTix.Domain.Aircraft.EAircraftType)flight.Aircraft.Type;
                type.CruiseProfileList.RemoveProfile(type.CruiseProfileList[1]);
                type.MaxFlightLevel = null;
                // The same main log text is parsed again against the edited type; true means
                // parsing succeeded.
                Assert.True(new SelnoTix.Domain.ASFlight.MFlightLogParser().DoParse(log.MainLogContent.MainlogFileContent, flight, route, out _));
            }
        }

        // Fuel statistics rows name aircraft types, which each adapter resolves against its own user's aircraft
        [Fact]
        public void FuelStatisticsResolveTheTypeAgainstTheirOwnUsersAircraft()
        {
            using (var installed = new InstalledFlight())
            {
                installed.Aircraft();
                // The row names type B738 for the city pair.
                installed.WriteAccountFile("fuelstat.csv", "ADEP;ADES;TYPE;FLIGHTS;P95;P99;NOTES", "EDDF;EDDM;B738;12;500;650;");
                var mine = new SelnoTix.Domain.ASFlight.Mediator.Adapters.FuelStatistics.MFuelStatisticsCsvAdapter(installed.AccountPath, installed.Installation.User);
                // a user of another account, whose assets hold no aircraft
                string other = System.IO.Path.Combine(installed.Installation.SharedPath, "LOWW");
                System.IO.Directory.CreateDirectory(System.IO.Path.Combine(other, "Assets"));
                var stranger = new SelnoTix.Domain.Users.EUser(2, new SelnoTix.Domain.Configurations.Entity.Users.EUserName("VIEanna"), "s3cret",
                    new SelnoTix.Domain.Users.EAccount(2, "LOWW", "Vienna Air", new SelnoTix.Utility.ASIoUtility.ASDirectory(other), false));
                // The second adapter is built for another account's user and then discarded; the
                // first adapter's result below is unaffected.
                new SelnoTix.Domain.ASFlight.Mediator.Adapters.FuelStatistics.MFuelStatisticsCsvAdapter(other, stranger);

                var statistic = Assert.Single(mine.GetFuelStatistics());
                // The B738 row resolves to the first user's aircraft named B737.
                Assert.Equal(new[] { "B737" }, statistic.TypeOfAircraft.Select(a => a.Name));
            }
        }

        // A rule on a point at the destination applies to the destination's STARs through that point
        [Fact]
        public void APointRuleAtTheDestinationNamesTheStarsThroughThePoint()
        {
            using (var installed = new InstalledFlight())
            {
                // One row closes point TABUM at EDDM for type B737.
                installed.WriteAccountFile("FlightPlanDataset/sidstaravlb.csv", "TYPE;APT;PROC;POINT;AVAILABLE;FROMTO;RWY;DAYS;FROM;TO;REMARKS", "B737;EDDM;;TABUM;N;;;;;;TABUM closed");
                var flight = installed.Flight();
                flight.AircraftState = installed.Aircraft().CreateStateObject();
                var rules = SelnoTix.Domain.ASFlight.ExtensionMethods.FlightRouteExtensionMethods.GetSIDSTARAvailability(flight).ToList();
                // The point rule itself has an empty procedure ident, and MIQ1A is the destination
                // STAR through TABUM.
                Assert.Equal(new[] { "", "MIQ1A" }, rules.Select(r => r.ProcedureIdent));
                Assert.All(rules, r => Assert.False(r.IsAvailable));
            }
        }

        [Fact]
        public void StandardViaAndNotViaPointsOfTheCityPair()
        {
            using (var installed = new InstalledFlight())
            {
                installed.WriteAccountFile("FlightPlanDataset/stdvianotvia.csv", "ADEP;ADES;VIA;NOTVIA", "EDDF;EDDM;ANEKI;TABUM", "EGLL;EDDM;FFM;MIQ");
                // Only the EDDF-EDDM row matches the flight; the EGLL row is for another city
                // pair.
                var viaNotVia = EApplication.DefaultUserInstance.ViaNotViaManager.GetStandardViaNotVia(installed.Flight()).Single();
                Assert.Equal(new[] { "ANEKI" }, viaNotVia.ViaPointIdentifiers);
                Assert.Equal(new[] { "TABUM" }, viaNotVia.NotViaPointIdentifiers);
            }
        }

        [Fact]
        public void RowsEndingOnTheDepartureDayMatchALaterDepartureThatDay()
        {
            using (var installed = new InstalledFlight())
            {
                var flight = installed.Flight();
                // Date drops the time of day, so each row's ToDate falls before the flight's
                // actual departure instant.
                var lastDay = flight.DepartureTime.Date;
                // Each matcher still returns its single row, so ToDate is compared by day and a
                // row ending that day matches.
                Assert.Single(new SelnoTix.Domain.ASFlight.Entity.FlightAdequateAirport.EAdequateAirportMatcher(
                    new[] { new SelnoTix.Domain.ASFlight.Entity.FlightAdequateAirport.EAdequateAirport { Active = true, ToDate = lastDay } }).GetMatches(flight));
                Assert.Single(new SelnoTix.Domain.ASFlight.Entity.FlightNoUpload.EFlightNoUploadMatcher(
                    new[] { new SelnoTix.Domain.ASFlight.Entity.FlightNoUpload.EFlightNoUpload { ToDate = lastDay } }).GetNoUploads(flight));
                Assert.Single(new SelnoTix.Domain.ASFlight.Entity.FlightAutoUpload.EFlightAutoUploadMatcher(
                    new[] { new SelnoTix.Domain.ASFlight.Entity.FlightAutoUpload.EFlightAutoUpload { ToDate = lastDay } }).GetAutoUploads(flight));
            }
        }

        [Fact]
        public void ALevelAboveTheCruiseTableGivesItsTopLevel()
        {
            using (var installed = new InstalledFlight())
            {
                // A requested level of 600 lies above the cruise table, and the result is the
                // table's top level, 280.
                Assert.Equal(280, MFlightLevelCalculator.GetLegalFlightLevel(600, installed.Aircraft(), installed.Airport("EDDF"), installed.Airport("EDDM"), false));
            }
        }
    }
}
