using System;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Foundation.ASWebServices.FlightPlanValidationAndRouteAssistanceServiceReference;
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Foundation.ASWebServices.Helpers
{
    /// <summary>
    /// Builds the flight log that the flight-plan validation service checks, from the flight's
    /// user, aircraft, rules, type, speed, airports, time, level, route, distance and flight time.
    /// </summary>
    public class FlightPlanValidationAndRouteAssistanceServiceReferenceHelper
    {
        public EDTOFlightLog CreateEDTOFlightLog(IUser user, IEAircraft aircraft, IEFlightRules flightRules, IEATCTypeOfFlight typeOfFlight, int cruiseSpeed, IAirport departureAirport, IAirport destinationAirport, DateTime departureTime, int flightLevel, string atcRoute, int distanceInNauticalMiles, double flighTimeInMinutes)
        {
            EDTOATCFlightRules rules = ToFlightRules(flightRules?.ShortName);
            return new EDTOFlightLog
            {
                FlightSpecification = new EDTOFlightSpecification
                {
                    User = new EDTOUser { UserName = user?.UserNameString, Account = new EDTOAccount { AccountName = user?.CurrentAccount?.Name } },
                    Aircraft = new EDTOAircraft
                    {
                        AircraftTailNumber = aircraft?.TailNumber,
                        AircraftTypeSpecification = new EDTOAircraftTypeSpecification
                        {
                            AircraftType = new EDTOAircraftType { AircraftICAOId = aircraft?.Type?.ICAOId, WakeTurbulenceCategory = ToWakeTurbulenceCategory(aircraft?.ATCInfo?.WakeTurbulenceCategory) }
                        },
                        TrueAirSpeed = new EDTOSpeed { Value = cruiseSpeed, Unit = SpeedUnit.Knots }
                    },
                    ATCData = new EDTOFlightATCData { FlightRules = rules, ATCFlightType = ToFlightType(typeOfFlight?.ShortDescription) },
                    IsVFRFlight = rules == EDTOATCFlightRules.Visual || rules == EDTOATCFlightRules.VFRFirst,
                    DepartureTime = departureTime,
                    DepartureAirport = new EDTOAirport { ICAOCode = departureAirport?.Identifier },
                    DestinationAirport = new EDTOAirport { ICAOCode = destinationAirport?.Identifier },
                    Flightlevel = flightLevel,
                    FlightRoute = new EDTORoute { ATCRoute = atcRoute, Distance = distanceInNauticalMiles, FlightLevel = flightLevel }
                },
                FlightTimes = new EDTOFlightTimes { ActualTime = new EDTOTime { Value = flighTimeInMinutes, Unit = TimeUnit.Minutes } }
            };
        }

        // The rules' ICAO letter: I, V, Y (IFR then VFR) or Z (VFR then IFR); anything else is IFR.
        private static EDTOATCFlightRules ToFlightRules(string shortName)
        {
            switch (shortName)
            {
                case "V": return EDTOATCFlightRules.Visual;
                case "Y": return EDTOATCFlightRules.IFRFirst;
                case "Z": return EDTOATCFlightRules.VFRFirst;
                default: return EDTOATCFlightRules.IFR;
            }
        }

        // The type's ICAO letter: S, N, G, M or X; anything else is a scheduled flight.
        private static EDTOATCFlightType ToFlightType(string shortDescription)
        {
            switch (shortDescription)
            {
                case "N": return EDTOATCFlightType.NonScheduled;
                case "G": return EDTOATCFlightType.General;
                case "M": return EDTOATCFlightType.Military;
                case "X": return EDTOATCFlightType.Other;
                default: return EDTOATCFlightType.Scheduled;
            }
        }

        private static EDTOAircraftWakeTurbulenceCategory ToWakeTurbulenceCategory(string code)
        {
            switch ((code ?? string.Empty).Trim().ToUpperInvariant())
            {
                case "L": return EDTOAircraftWakeTurbulenceCategory.Light;
                case "H": return EDTOAircraftWakeTurbulenceCategory.Heavy;
                case "S": return EDTOAircraftWakeTurbulenceCategory.Super;
                default: return EDTOAircraftWakeTurbulenceCategory.Medium;
            }
        }
    }
}
