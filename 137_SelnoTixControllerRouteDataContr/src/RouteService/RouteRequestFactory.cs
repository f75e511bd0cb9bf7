/*
 * Builds a RoutesRequest for the RoutesFetcher client from plain flight inputs. CreateRequest
 * fills the airports by ICAO identifier, the aircraft block from the EAircraft and its ATC info,
 * the flight specification, the departure time and the equipment. Each coded value is delegated to
 * a small private mapper. The mappers turn one-letter codes into client enums, with a default for
 * anything unrecognised, and derive a cruise-level band from the single requested level.
 */
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.ASFlight.ExtensionMethods;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.RoutesFetcher.Client;
using SelnoTix.Utility.ASUnits.ASMass;
using System;
using System.Linq;
using RoutesClient = SelnoTix.RoutesFetcher.Client;

namespace SelnoTix.Controller.RouteDataController.RouteService
{
    internal static class RouteRequestFactory
    {
        public static RoutesRequest CreateRequest(string departureAirportIdentifier,
            string destinationAirportIdentifier,
            int flightLevel,
            DateTime departureTime,
            EAircraft aircraft,
            ASMass aircraftTakeOffMass,
            IEFlightRules flightRules,
            IEFlightSpecification flightSpecification)
        {
            // Address and OperatorIdentifier come from the one OtherInfo entry whose Information
            // is "CODE/" or "CODE" (or "OPR/" or "OPR"). No match gives null; two matches make
            // SingleOrDefault throw InvalidOperationException. Take-off mass is rounded half away
            // from zero, e.g. 70500.5 kg gives 70501.
            return new RoutesRequest
            {
                DepartureAirport = new RoutesClient.Airport
                {
                    Icao = departureAirportIdentifier
                },
                DestinationAirport = new RoutesClient.Airport
                {
                    Icao = destinationAirportIdentifier
                },
                Aircraft = new RoutesClient.Aircraft
                {
                    TypeOfAircraft = aircraft.Type.ICAOId,
                    Registration = aircraft.TailNumber,
                    Address = aircraft.ATCInfo
                        .OtherInfo
                        .Where(x => x.Information == "CODE/" || x.Information == "CODE")
                        .SingleOrDefault()
                        ?.Title,
                    OperatorIdentifier = aircraft.ATCInfo
                        .OtherInfo
                        .Where(x => x.Information == "OPR/" || x.Information == "OPR")
                        .SingleOrDefault()
                        ?.Title,
                    TakeOffMassInKilograms = (int)Math.Round(aircraftTakeOffMass.In(new Kilogram()), 0, MidpointRounding.AwayFromZero),
                    WakeTurbulenceCategory = GetWakeTurbulenceCategory(aircraft),
                },
                FlightSpecification = new RoutesClient.FlightSpecification
                {
                    CruiseSpeed = GetDefaultCruiseSpeed(aircraft, flightLevel),
                    FlightType = GetFlightType(flightSpecification),
                    FlightRule = GetFlightRule(flightRules),
                    FlightLevelConfiguration = GetFlightLevelConfiguration(flightLevel),
                },
                FlightTime = new FlightTime
                {
                    ScheduledTimeOfDeparture = departureTime,
                },
                Equipment = AircraftEquipmentHelper.GetEquipment(aircraft),
            };
        }

        /// <summary>
        /// "L", "H" and "S" map to their categories. Any other code, an empty one, or missing ATC
        /// info falls back to Medium.
        /// </summary>
        private static WakeTurbulence GetWakeTurbulenceCategory(EAircraft aircraft)
        {
            var aircraftTurbulence = aircraft?.ATCInfo?.WakeTurbulenceCategory ?? "";

            switch(aircraftTurbulence)
            {
                case "L":
                    return WakeTurbulence.LowDensity;
                case "H":
                    return WakeTurbulence.HighDensity;
                case "S":
                    return WakeTurbulence.Superintense;
                default:
                    return WakeTurbulence.Medium;
            }
        }

        /// <summary>
        /// "V", "Z" and "Y" map directly; a null or any other short name falls back to IFR.
        /// </summary>
        private static FlightRule GetFlightRule(IEFlightRules flightRules)
        {
            var rule = flightRules.ShortName ?? "";

            switch(rule)
            {
                case "V":
                    return FlightRule.VFR;
                case "Z":
                    return FlightRule.Z;
                case "Y":
                    return FlightRule.Y;
                default:
                    return FlightRule.IFR;
            }
        }

        private static FlightType GetFlightType(IEFlightSpecification flightSpecification)
        {
            // A null specification short-circuits the chain to "" and so to Scheduled. Any code
            // other than G, M, N or O also gives Scheduled.
            var type = flightSpecification?.ATCTypeOfFlight.ShortDescription ?? "";

            switch (type)
            {
                case "G":
                    return FlightType.General;
                case "M":
                    return FlightType.Military;
                case "N":
                    return FlightType.NotScheduled;
                case "O":
                    return FlightType.Other;
                default:
                    return FlightType.Scheduled;
            }
        }

        private static int GetDefaultCruiseSpeed(EAircraft aircraft, int flightlevel)
        {
            // Speed for the requested level, which is also the top of the band built below.
            return aircraft.GetCruiseSpeed(flightlevel);
        }

        /// <summary>
        /// Levels of 200 and above get a band reaching 100 levels lower: 350 gives 250 to 350, and
        /// 200 gives 100 to 200. Below 200 the band is a single level, e.g. 190 gives 190 to 190.
        /// </summary>
        private static RoutesClient.FlightLevelConfiguration GetFlightLevelConfiguration(int flightLevel)
        {
            int minCruise = flightLevel;
            if (flightLevel >= 200)
            {
                minCruise -= 100;
            }

            return new RoutesClient.FlightLevelConfiguration
            {
                MaxCruiseFlightLevel = flightLevel,
                MinCruiseFlightLevel = minCruise
            };
        }
    }
}
