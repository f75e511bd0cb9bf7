/*
 * Tests two rules of the ICAO form that run without WPF. First, the other-info utility reads an
 * item 18 string into selector items, ticking matches and filling their values, and the ticked
 * items join back into the same string. Second, DTOFlightLogConverter writes the short ATC message
 * from a flight log. BlankForm builds a minimal log and varies only the flight type, speed unit
 * and level unit, so each assertion checks the letter that one setting produces.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Domain.ASFlight.Mediator;
using SelnoTix.Domain.ServiceInterfaces.Entity;
using SelnoTix.UIUtilities.ASOtherInfoSelector;
using Xunit;

namespace SelnoTix.Tests.ICAOFlightPlanningLite
{
    /// <summary>
    /// The rules under 116's form that run without WPF (its view model is a WPF type and doesn't load under Mono):
    /// item 18 text read back into the selector's items, and the ICAO letters the form files its units and
    /// flight type under, as the short ATC text writes them.
    /// </summary>
    public class ICAOFormRulesTests
    {
        [Fact]
        public void Item18TextTicksTheSelectorItemsAndReadsBackTheSame()
        {
            var items = new List<ASOtherInfoItem>
            {
                new ASOtherInfoItem { ItemIndicator = "STS", ItemOrder = 1 },
                new ASOtherInfoItem { ItemIndicator = "PBN", ItemOrder = 2 },
                new ASOtherInfoItem { ItemIndicator = "DOF", ItemOrder = 9 },
                new ASOtherInfoBigItem { ItemIndicator = "RMK", ItemOrder = 23 }
            };
            // Three space-separated items, each an indicator, a slash and a value; STS is left
            // out, and RMK's value has a space inside it.
            const string code = "PBN/B1D1 DOF/240315 RMK/TCAS EQUIPPED";

            // Parsing ticks each item whose indicator appears in the code and stores its value.
            // RMK keeps both of its words, "TCAS EQUIPPED".
            ASOtherInfoUtility.Instance.ParseOtherInfoCode(items, code);

            Assert.Equal(new[] { "PBN", "DOF", "RMK" }, items.Where(e => e.IsSelected).Select(e => e.ItemIndicator));
            Assert.Equal("TCAS EQUIPPED", items[3].ItemValue);
            // string.Join uses each ticked item's string form, ordered by ItemOrder 2, 9, 23. The
            // result matches the input, so each form is indicator/value.
            Assert.Equal(code, string.Join(" ", items.Where(e => e.IsSelected).OrderBy(e => e.ItemOrder)));

            // A second parse on the same list clears what the first one set: only STS stays
            // ticked, and PBN's value is emptied.
            ASOtherInfoUtility.Instance.ParseOtherInfoCode(items, "STS/HOSP");
            Assert.Equal(new[] { "STS" }, items.Where(e => e.IsSelected).Select(e => e.ItemIndicator));
            Assert.Equal("", items[1].ItemValue);
        }

        /// <summary>
        /// level is a number in levelUnit, for example 95 with F becomes F095 and 1130 with S
        /// becomes S1130.
        /// </summary>
        private static EDTOFlightLog BlankForm(EDTOATCFlightType type, SpeedUnit speedUnit, EDTOFlightLevelUnit levelUnit, int level)
        {
            var spec = new EDTOFlightSpecification
            {
                ATCCallsign = "DEM101",
                Flightlevel = level,
                FilingFlightLevelUnit = levelUnit,
                DepartureTime = new DateTime(2026, 12, 15, 9, 5, 0),
                DepartureAirport = new EDTOAirport { Identifier = "EKCH" },
                DestinationAirport = new EDTOAirport { Identifier = "ESSA" },
                FlightRoute = new EDTORoute { ATCRoute = "NEXEN DCT TOSLA" },
                ATCItem18Code = "DOF/261215",
                ATCData = new EDTOFlightATCData { FlightRules = EDTOATCFlightRules.IFR, ATCFlightType = type, ATCSupplementaryInfo = new EDTOATCFlightSupplementaryInfo { PersonsOnBoard = "2" } },
                Aircraft = new EDTOAircraft
                {
                    TrueAirSpeed = new EDTOSpeed { Value = 450, Unit = speedUnit },
                    AircraftTypeSpecification = new EDTOAircraftTypeSpecification
                    {
                        AircraftType = new EDTOAircraftType { AircraftICAOId = "C172", WakeTurbulenceCategory = EDTOAircraftWakeTurbulenceCategory.Light }
                    },
                    // The blank form's equipment objects, as 116's InitializeFlightLog creates them.
                    AircraftATCInfo = new EDTOAircraftATCInfo
                    {
                        AircraftEquipment = new EDTOAircraftEquipment
                        {
                            RadioAndNavEquipment = new EDTORadioAndNavigationEquipment { ACARSEquipment = new EDTOACARSEquipment(), CPDLCEquipment = new EDTOCPDLCEquipment(), RTFEquipment = new EDTORTFEquipment() },
                            SurveillanceEquipment = new EDTOSSREquipment { ADSCapabilities = new EDTOADSCapabilities(), ModeS = new EDTOModeSCapabilities { ModeSCapable = true } }
                        },
                        AircraftFrequencyAvailability = new EDTOAircraftFrequencyAvaliability(),
                        AircraftLifeJacketEquipment = new EDTOAircraftLifeJacketEquipment(),
                        AircraftSurvivalEquipment = new EDTOAircraftSurvivalEquipment()
                    }
                }
            };
            // ActualTime of 75 minutes becomes the estimated elapsed time 0115 after the
            // destination.
            var times = new EDTOFlightTimes
            {
                ActualTime = new EDTOTime { Value = 75, Unit = TimeUnit.Minutes },
                ATCEndurance = new EDTOTime { Value = 180, Unit = TimeUnit.Minutes }
            };
            return new EDTOFlightLog { FlightSpecification = spec, FlightTimes = times };
        }

        // A blank form files a general-aviation flight (G), knots as N and the ICAO level letters as their units.
        [Fact]
        public void TheShortATCCarriesTheFormsICAOLetters()
        {
            // Flight type general aviation at 450 knots, flight level 95.
            string atc = DTOFlightLogConverter.GenerateShortATC(BlankForm(EDTOATCFlightType.GENERAL_AVIATION, SpeedUnit.KT, EDTOFlightLevelUnit.F, 95));
            Assert.StartsWith("(FPL-DEM101-IG\n-C172/L-", atc);
            // Departure at 09:05 gives EKCH0905, 450 knots at level 95 give N0450F095 in front of
            // the route, and 75 minutes give ESSA0115.
            Assert.Contains("-EKCH0905\n-N0450F095 NEXEN DCT TOSLA\n-ESSA0115", atc);

            // A non-scheduled flight writes type letter N after the I.
            Assert.Contains("-IN\n", DTOFlightLogConverter.GenerateShortATC(BlankForm(EDTOATCFlightType.NON_SCHEDULED, SpeedUnit.KT, EDTOFlightLevelUnit.F, 95)));
            // Speed in KM writes K and four digits (K0450); a level in S writes S and four digits
            // (S1130).
            Assert.Contains("-K0450S1130 ", DTOFlightLogConverter.GenerateShortATC(BlankForm(EDTOATCFlightType.Scheduled, SpeedUnit.KM, EDTOFlightLevelUnit.S, 1130)));
            // A level in M also writes four digits: 350 becomes M0350.
            Assert.Contains("-N0450M0350 ", DTOFlightLogConverter.GenerateShortATC(BlankForm(EDTOATCFlightType.Scheduled, SpeedUnit.KT, EDTOFlightLevelUnit.M, 350)));
        }
    }
}
