/*
 * Tests how the ICAO lite form's data is built and checked. TempHelper.CreateEDTOFlightLog turns a
 * form specification and times into a flight log, putting speed and level in front of the route
 * and turning the PBN item 18 text into equipment flags. MNMDTOFlightValidationManager sends that
 * log to the flight-plan validation service whose URL the facade holds. DispatchViewModel collects
 * typed AFTN addresses and enables its dispatch command only while one is marked for filing.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Applications.ICAOFlightPlanningLite;
using SelnoTix.Applications.ICAOFlightPlanningLite.ViewModels;
using SelnoTix.Domain.ASFlight.Entity.FlightAFTNAddresses;
using SelnoTix.Domain.ASFlight.Mediator.Validation;
using SelnoTix.Domain.ServiceInterfaces.Entity;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Tests.ASWebServices;
using Xunit;

namespace SelnoTix.Tests.ICAOFlightPlanningLite
{
    /// <summary>
    /// 116's form data as its validation command sends it: TempHelper builds the flight log that the flight-plan
    /// validation service (the stand-in) receives; the AMEXSY dispatch list (the upload itself runs under WPF's wait
    /// cursor).
    /// </summary>
    [Collection("WebServiceFactories")]
    public class ICAOFplLiteTests
    {
        /// <summary>
        /// Only the route and the PBN item text change between tests; level 350 in FlightLevel
        /// units and 450 knots always give the route prefix N0450F350.
        /// </summary>
        private static EDTOFlightSpecification Form(string route, string item18)
        {
            return new EDTOFlightSpecification
            {
                ATCCallsign = "DEM101",
                Flightlevel = 350,
                FilingFlightLevelUnit = EDTOFlightLevelUnit.FlightLevel,
                DepartureTime = new DateTime(2026, 12, 15, 12, 30, 0),
                DepartureAirport = new EDTOAirport { Identifier = "EKCH" },
                DestinationAirport = new EDTOAirport { Identifier = "ESSA" },
                FlightRoute = new EDTORoute { ATCRoute = route },
                User = new EDTOUser { UserName = "pilot1", Account = new EDTOAccount { AccountName = "PPS-DEMO" } },
                ATCData = new EDTOFlightATCData
                {
                    FlightRules = EDTOATCFlightRules.IFR,
                    ATCFlightType = EDTOATCFlightType.Scheduled,
                    ATCOtherItemFieldList = new EDTOATCOtherItemFieldList
                    {
                        ATCOtherItemFields = new List<EDTOATCOtherItemField> { new EDTOATCOtherItemField { Key = "PBN", Text = item18 } }
                    }
                },
                Aircraft = new EDTOAircraft
                {
                    TrueAirSpeed = new EDTOSpeed { Value = 450, Unit = SpeedUnit.Knots },
                    AircraftTypeSpecification = new EDTOAircraftTypeSpecification
                    {
                        AircraftType = new EDTOAircraftType { AircraftICAOId = "B738", WakeTurbulenceCategory = EDTOAircraftWakeTurbulenceCategory.Medium }
                    },
                    AircraftATCInfo = new EDTOAircraftATCInfo { AircraftEquipment = new EDTOAircraftEquipment() }
                }
            };
        }

        [Fact]
        public void TheFormIsSentAsAFlightLogAndValidated()
        {
            var times = new EDTOFlightTimes { ActualTime = new EDTOTime { Value = 75, Unit = TimeUnit.Minutes } };
            // A1D2 is read as two codes, A1 and D2.
            var log = TempHelper.CreateEDTOFlightLog(Form("NEXEN DCT TOSLA", "A1D2"), times);

            // The route is prefixed with N and the four-digit speed, then F and the three-digit
            // level.
            Assert.Equal("N0450F350 NEXEN DCT TOSLA", log.FlightSpecification.FlightRoute.ATCRoute);
            var pbn = log.FlightSpecification.Aircraft.AircraftATCInfo.AircraftEquipment.PerformanceBasedNavigation;
            // A1 sets RNAV10 and D2 sets RNAV1GNSS; the RNAV1All flag stays false.
            Assert.True(pbn.RNAV10 && pbn.RNAV1GNSS && !pbn.RNAV1All);

            // As the view model's validation worker calls it.
            WebServiceFactoryFacade.RegisterFlightPlanValidationService(StandIn.Url("FlightPlanValidationService"));
            // The same manager instance then validates a second flight log.
            Assert.True(MNMDTOFlightValidationManager.Instance.ValidateFlight(log).IsNMValid);
            // A route of a waypoint and an airway with no end point fails validation, and the
            // error text carries ROUTE49.
            var result = MNMDTOFlightValidationManager.Instance.ValidateFlight(TempHelper.CreateEDTOFlightLog(Form("NEXEN UL608", "A1"), times));
            Assert.False(result.IsNMValid);
            Assert.Contains("ROUTE49", result.NMValidationError);
        }

        [Fact]
        public void AnOddPBNCodeStopsTheFlightLog()
        {
            // A1D leaves a trailing D without its number, so building the log throws
            // ArgumentException, even with null times.
            Assert.Throws<ArgumentException>(() => TempHelper.CreateEDTOFlightLog(Form("NEXEN DCT TOSLA", "A1D"), null));
        }

        // PBN code B3 (RNAV 5 DME/DME) is sent as that capability, not as B4's VOR/DME.
        [Fact]
        public void PBNCodeB3IsSentAsDMEDME()
        {
            var times = new EDTOFlightTimes { ActualTime = new EDTOTime { Value = 75, Unit = TimeUnit.Minutes } };
            var pbn = TempHelper.CreateEDTOFlightLog(Form("NEXEN DCT TOSLA", "B3"), times).FlightSpecification.Aircraft.AircraftATCInfo.AircraftEquipment.PerformanceBasedNavigation;
            // The log is built the same way as in the first test, only with code B3.
            Assert.True(pbn.RNAV5DME && !pbn.RNAV5VORDME);
        }

        // Typed AFTN addresses join the dispatch list; dispatch is offered while one of them is marked for filing.
        [Fact]
        public void DispatchIsOfferedWhileAnAFTNAddressIsMarkedForFiling()
        {
            var dispatch = new DispatchViewModel(new EDTOFlightLog { FlightSpecification = new EDTOFlightSpecification { FLTNumber = "DEM123" } });
            // With no addresses yet, dispatch is refused.
            Assert.False(dispatch.DispatchFlightToAmexsyCommand.CanExecute(null));

            // Several addresses can be typed at once, separated by spaces.
            dispatch.CustomAFTN = "EKCHZPZX EKCHYFYX";
            Assert.True(dispatch.AddAFTNAddressCommand.CanExecute(null));
            dispatch.AddAFTNAddressCommand.Execute(null);

            var addresses = dispatch.AFTNAddresses.Cast<EAFTNAddress>().ToList();
            Assert.Equal(new[] { "EKCHZPZX", "EKCHYFYX" }, addresses.Select(a => a.Code));
            // After the add, the input box is cleared and the two addresses are listed in the
            // order typed.
            Assert.Equal("", dispatch.CustomAFTN);
            // Newly added addresses start marked for filing, which opens dispatch.
            Assert.True(dispatch.DispatchFlightToAmexsyCommand.CanExecute(null));

            addresses.ForEach(a => a.ShouldFileTo = false);
            // Unmarking every address closes dispatch again.
            Assert.False(dispatch.DispatchFlightToAmexsyCommand.CanExecute(null));

            dispatch.CustomAFTN = "EKCH";
            // A four-letter entry, shorter than the eight-letter addresses above, is refused by
            // the add command.
            Assert.False(dispatch.AddAFTNAddressCommand.CanExecute(null));
        }
    }
}
