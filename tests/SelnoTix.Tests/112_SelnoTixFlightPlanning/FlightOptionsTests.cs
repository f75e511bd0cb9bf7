using System;
using System.Linq;
using SelnoTix.Controller.FlightDataController;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.FlightPlanning.ViewModel;
using SelnoTix.FlightPlanning.ViewModel.AdequateAirports;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Tests.ASWebServices;
using SelnoTix.Tests.DomainASFlight;
using SelnoTix.Tests.DomainASLocation;
using Xunit;

namespace SelnoTix.Tests.FlightPlanning
{
    /// <summary>
    /// The flight's option dialogs of 112 over the controller of a flight EDDF-EDDM of the installed user, as
    /// FlightViewModel creates them: customized historical winds and adequate airports.
    /// </summary>
    [Collection(Installation.Collection)]
    public class FlightOptionsTests
    {
        private static CFlightDataController Controller(InstalledFlight installed)
        {
            WebServiceFactoryFacade.RegisterCrewBriefingUserService(StandIn.Url("CrewBriefingUserService"));
            installed.WriteAccountFile("fuel.csv");
            var controller = new CFlightDataController(installed.Installation.User, "8.0", false) { DisableMainCalulation = true };
            controller.FlightSpec = installed.Flight();
            return controller;
        }

        // The months picked form one range, across the turn of the year too; a gap is refused with a warning.
        // Accepting gives the flight's wind type the range from its first month and the probability; no month at
        // all goes back to forecasted winds.
        [Fact]
        public void CustomizedWindsTakeOneRangeOfMonthsAndAProbability()
        {
            using (var installed = new InstalledFlight())
            {
                var controller = Controller(installed);
                var winds = new CustomizedHistoricalWindType();
                controller.FlightSpec.SelectedWindType = winds;
                var model = new CustomizedHistoricalWindsViewModel(controller);

                model.AvailableItems[0].IsChecked = true;
                model.AvailableItems[2].IsChecked = true;
                Assert.Equal("Invalid Range", model.WarningMessage);
                Assert.False(model.CloseCommand.CanExecute(null));

                model.AvailableItems[2].IsChecked = false;
                model.AvailableItems[11].IsChecked = true;
                model.AvailableItems[10].IsChecked = true;
                Assert.Equal("", model.WarningMessage);
                model.ProbabilityValue = 85;
                model.CloseCommand.Execute(null);
                Assert.Same(winds, controller.FlightSpec.SelectedWindType);
                Assert.Equal(new[] { 11, 12, 1 }, winds.IncludedMonths.Select(m => m.Month));
                Assert.Equal(85, winds.Probability);

                model.AllChecked = false;
                model.CloseCommand.Execute(null);
                Assert.IsType<ForecastedWindType>(controller.FlightSpec.SelectedWindType);
                Assert.Equal(50, model.ProbabilityValue);
            }
        }

        // The route's adequate airports are listed with runways at least as long as asked (EKCH, 11800 ft, is
        // not), nearest to the departure first; an airport added by its IATA code joins them, and the selected ones
        // become the flight's own list.
        [Fact]
        public void AdequateAirportsAreFilteredByRunwayLengthAndAppliedToTheFlight()
        {
            using (var installed = new InstalledFlight())
            {
                var controller = Controller(installed);
                controller.FlightSpec.AvailableAdequateAirportList = new[] { "EKCH", "KJFK", "EGLL" }.Select(installed.Airport).ToList();
                var model = new AdequateAirportsSelectorViewModel(controller) { MinimumRunwayLength = 12000 };

                model.ApplyRunwayLengthFilterCommand.Execute(null);
                Assert.Equal(new[] { "EGLL", "KJFK" }, model.AdequateAirportList.Select(a => a.Airport.Identifier));

                model.AirportId = "CPH";
                Assert.True(model.AddAirportCommand.CanExecute(null));
                model.AddAirportCommand.Execute(null);
                model.AdequateAirportList.First(a => a.Airport.Identifier == "KJFK").IsSelected = false;
                model.ApplyAdequateAirportsToFlightCommand.Execute(null);
                Assert.Equal(new[] { "EGLL", "EKCH" }, controller.FlightSpec.UserDefinedAdequateAirportList.Select(a => a.Identifier));
            }
        }
    }
}
