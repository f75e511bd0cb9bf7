/*
 * Tests the flight agenda: saving and reopening the agenda through the user's agenda manager,
 * reading RPL files, the view model's bulk fields, expanding recurring flights into dated ones,
 * and uploading them. AgendaManager starts the application with the flight planning system's
 * factory and resolves the agenda manager for the installation's user. Tests that call it restart
 * the application with MManagerFactory.Instance in a finally block, so later tests find the
 * factory they expect. ViewModelOver and Call reach the view model without running its constructor
 * and call its non-public methods by name. Item builds a recurring flight that several tests
 * share, including the upload test in the second class.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.Serialization;
using ASConfiguration;
using ASFlightAgenda;
using ASFlightAgenda.Entity;
using ASFlightAgenda.Mediator;
using ASInterfaces.ManagerInterfaces;
using FlightAgenda.ViewModels;
using FlightPlanningSystem;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ManagerFactory;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Domain.Configurations.Entity.Users;
using SelnoTix.Domain.Users;
using SelnoTix.Tests.ASWebServices;
using SelnoTix.Tests.DomainASLocation;
using Xunit;

namespace SelnoTix.Tests.FlightAgenda
{
    /// <summary>
    /// The installation collection keeps these tests from running in parallel with others that
    /// change the running application.
    /// </summary>
    [Collection(Installation.Collection)]
    public class FlightAgendaTests
    {
        private static IMFlightAgendaManager AgendaManager(Installation installation)
        {
            // Each call replaces the running application's manager factory, so the factory has to
            // be set back after the test.
            EApplication.StartApplication(new FlightPlanningSystemManagerFactory());
            return (IMFlightAgendaManager)EApplication.UserInstance(installation.User).ResolveManager(typeof(IMFlightAgendaManager));
        }

        /// <summary>The module's view model over an agenda, as far as it stands without its WPF module and ribbon.</summary>
        internal static FlightAgendaViewModel ViewModelOver(IEFlightAgenda agenda)
        {
            // GetUninitializedObject skips the constructor and the field initializers, so only
            // FlightAgenda is set; members that depend on constructor state stay null.
            var viewModel = (FlightAgendaViewModel)FormatterServices.GetUninitializedObject(typeof(FlightAgendaViewModel));
            viewModel.FlightAgenda = agenda;
            return viewModel;
        }

        internal static object Call(FlightAgendaViewModel viewModel, string method, params object[] args)
            => typeof(FlightAgendaViewModel).GetMethod(method, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(viewModel, args);

        internal static EFlightAgendaItem Item(string flightNumber, string days = "1030000")
            => new EFlightAgendaItem { Id = 1, FlightNumber = flightNumber, Days = days, FromDate = new DateTime(2026, 12, 14), ToDate = new DateTime(2026, 12, 27),
                Std = new TimeSpan(23, 0, 0), Sta = new TimeSpan(1, 0, 0), DepartureAirport = "EKCH", ArrivalAirport = "ESSA", Aircraft = "OY-DEM", Pic = "ABE", Route = "DCT" };

        // The user's agenda manager of the shell's factory opens the account's agenda (empty before the first
        // save); the saved agenda is in the account's Assets folder and opens again after a restart.
        [Fact]
        public void TheSavedAgendaOpensAgainFromTheAccountsAssets()
        {
            using (var installation = new Installation())
            {
                try
                {
                    var repository = AgendaManager(installation).GetFlightAgendaRepository() as MFlightAgendaRepository;
                    var agenda = repository.GetData("");
                    Assert.Empty(agenda.Flights);

                    agenda.Flights.Add(Item("SX101"));
                    repository.Save(agenda);
                    // The saved agenda is written as FlightAgenda.xml in the account's Assets
                    // folder.
                    Assert.True(File.Exists(Path.Combine(installation.AccountPath, "Assets", "FlightAgenda.xml")));

                    // A fresh manager gives a different agenda object, so its content must come
                    // from the saved file.
                    var opened = AgendaManager(installation).GetFlightAgendaRepository().GetData("");
                    Assert.NotSame(agenda, opened);
                    var flight = opened.Flights.Single();
                    Assert.Equal(new object[] { "SX101", "1030000", new DateTime(2026, 12, 14), new DateTime(2026, 12, 27), new TimeSpan(23, 0, 0), new TimeSpan(1, 0, 0), "EKCH", "ESSA", "OY-DEM", "ABE", "DCT" },
                                 new object[] { flight.FlightNumber, flight.Days, flight.FromDate, flight.ToDate, flight.Std, flight.Sta, flight.DepartureAirport, flight.ArrivalAirport, flight.Aircraft, flight.Pic, flight.Route });
                }
                finally
                {
                    // the running application as the installation left it, its settings read
                    EApplication.StartApplication(MManagerFactory.Instance);
                    // Checks that the restored application reads its settings before the
                    // installation is disposed.
                    Assert.NotNull(EApplication.GenericInstance.ApplicationSettings);
                }
            }
        }

        // The agenda manager's RPL repository reads the account's RPL file, and any other RPL file by its path.
        [Fact]
        public void TheRPLRepositoryReadsTheAccountsRPLFile()
        {
            using (var installation = new Installation())
            {
                try
                {
                    Directory.CreateDirectory(Path.Combine(installation.AccountPath, "Assets"));
                    File.WriteAllLines(Path.Combine(installation.AccountPath, "Assets", "FlightAgenda.rpl"),
                        new[] { "2 261214 270327 1030000 SXS101     B738 M EKCH 2300 ESSA 0110 +", "3 N0450F350 DCT SVD", "4 DOF/261214" });
                    string other = Path.Combine(installation.SharedPath, "other.rpl");
                    File.WriteAllLines(other, new[] { "2 261201 261231 0000067 SXS202     A320 M ESSA 0700 EKCH 0105  " });

                    var rpl = AgendaManager(installation).GetRPLRepository();

                    // The key joins the aircraft identification, the start of the period and the
                    // days, as they appear in the type-2 line; the elapsed time 0110 becomes 1
                    // hour 10 minutes.
                    var item = rpl.GetData("SXS101 261214 1030000");
                    Assert.Equal(new object[] { "EKCH", new TimeSpan(23, 0, 0), "ESSA", new TimeSpan(1, 10, 0), "N0450F350 DCT SVD", "DOF/261214" },
                                 new object[] { item.DepartureAerodrome, item.DepartureTime, item.DestinationAerodrome, item.TotalEstimatedElapsedTime, item.Route, item.Remarks });
                    // With an explicit path, GetAllData reads that file instead of the account's
                    // file.
                    Assert.Equal("SXS202", rpl.GetAllData(other).Single().AircraftIdentification);
                }
                finally
                {
                    // the running application as the installation left it, its settings read
                    EApplication.StartApplication(MManagerFactory.Instance);
                    Assert.NotNull(EApplication.GenericInstance.ApplicationSettings);
                }
            }
        }

        // A new row, and the bulk fields that set the days and the period of every row; all-zero days change nothing.
        [Fact]
        public void BulkFieldsSetEveryRowAndAddAppendsARow()
        {
            var viewModel = ViewModelOver(new EFlightAgenda());
            // The command appends a new EFlightAgendaItem, which becomes Flights[0]; the item
            // added next is Flights[1].
            Call(viewModel, "ExecuteAddCommand");
            viewModel.FlightAgenda.Flights.Add(Item("SX102"));

            viewModel.AllDays = "1111100";
            // Setting all-zero days leaves every row at "1111100", the value set just before.
            viewModel.AllDays = "0000000";
            // The bulk dates are applied to both rows, including the one the command added.
            viewModel.AllFromDate = new DateTime(2027, 1, 4);
            viewModel.AllToDate = new DateTime(2027, 1, 10);

            Assert.Equal(2, viewModel.FlightAgenda.Flights.Count);
            Assert.IsType<EFlightAgendaItem>(viewModel.FlightAgenda.Flights[0]);
            Assert.All(viewModel.FlightAgenda.Flights, f => Assert.Equal(new object[] { "1111100", new DateTime(2027, 1, 4), new DateTime(2027, 1, 10) }, new object[] { f.Days, f.FromDate, f.ToDate }));
        }

        // The agenda's recurring flight expanded into the dated flights that are uploaded; a night arrival is on
        // the next day.
        [Fact]
        public void ARecurringFlightExpandsIntoItsDatedFlights()
        {
            var flights = new FlightAgendaCalculator().Calculate(new[] { Item("SX101") }).ToList();

            Assert.Equal(new[] { 14, 16, 21, 23 }, flights.Select(f => f.Std.Day));
            // Every arrival is two hours after its departure, so the 23:00 departures land at
            // 01:00 on the following day.
            Assert.All(flights, f => Assert.Equal(f.Std.AddHours(2), f.Sta));
            Assert.All(flights, f => Assert.Equal(new[] { "SX101", "EKCH", "ESSA", "OY-DEM", "ABE" }, new[] { f.FlightNumber, f.DepartureAirport, f.ArrivalAirport, f.Aircraft, f.Pic }));
        }
    }

    /// <summary>
    /// The upload test registers endpoints on the shared web service factories, so it is in the
    /// collection of other tests that do the same.
    /// </summary>
    [Collection("WebServiceFactories")]
    public class FlightAgendaUploadTests
    {
        // The dated flights, as the view model hands them to the scheduled-flight service, land in the account's
        // flight list; a user of another account is refused.
        [Fact]
        public void DatedFlightsUploadToTheAccountsFlightList()
        {
            WebServiceFactoryFacade.RegisterScheduledFlightService(StandIn.Url("ScheduledFlightService"));
            WebServiceFactoryFacade.RegisterRetrieveScheduledFlightService(StandIn.Url("RetrieveScheduledFlightService"));
            string flightNumber = "A" + Guid.NewGuid().ToString("N").Substring(0, 6).ToUpperInvariant();
            // The private CreateScheduledUploadFlightList turns the dated flights into the
            // service's Flight objects. With days "1000000", only the Mondays are included.
            var upload = ((List<SelnoTix.Foundation.ASWebServices.ScheduledFlightServiceReference.Flight>)FlightAgendaTests.Call(FlightAgendaTests.ViewModelOver(new EFlightAgenda()), "CreateScheduledUploadFlightList",
                new FlightAgendaCalculator().Calculate(new[] { FlightAgendaTests.Item(flightNumber, "1000000") }))).ToArray();

            using (var service = WebServiceFactoryFacade.GetScheduledFlightService())
            {
                service.UploadScheduledFlightsAsync("pilot1", "secret1", "PPS-DEMO", upload).Wait();
                // Wait wraps a failure in an AggregateException, so ThrowsAny is used for the
                // refused user of another account.
                Assert.ThrowsAny<Exception>(() => service.UploadScheduledFlightsAsync("dispatch1", "secret3", "PPS-DEMO", upload).Wait());
            }

            // The user's account uses the same account code as the upload, so the stored flights
            // are listed for it.
            var user = new EUser(1, new EUserName("pilot1"), "secret1",
                new EAccount(1, "EKCH", "PPS-DEMO", new Utility.ASIoUtility.ASDirectory(Path.GetTempPath()), false));
            using (var service = WebServiceFactoryFacade.GetRetrieveScheduledFlightService())
            {
                var stored = service.GetScheduledFlights(user, new DateTime(2026, 12, 1), new DateTime(2027, 1, 1)).Where(f => f.CommercialFlightNumber == flightNumber).ToList();
                // Only the two Mondays in the period remain, each departing at 23:00.
                Assert.Equal(new[] { new DateTime(2026, 12, 14, 23, 0, 0), new DateTime(2026, 12, 21, 23, 0, 0) }, stored.Select(f => f.ScheduledTimeOfDeparture));
                // The PIC of the agenda row becomes the single crew member's code.
                Assert.All(stored, f => Assert.Equal(new[] { "OY-DEM", "EKCH", "ESSA", "ABE" }, new[] { f.AircraftRegistration, f.Airports[0].Icao, f.Airports[1].Icao, f.Crew.Single().Code }));
            }
        }
    }
}
