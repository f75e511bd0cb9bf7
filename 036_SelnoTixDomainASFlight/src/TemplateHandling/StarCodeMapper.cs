/*
 * Turns template star-code tokens into tag/value pairs filled in from a flight specification.
 * GetStarCodes walks the tokens in order and hands each one to GetStarCode. GetStarCode strips
 * asterisks and whitespace, parses the rest as a StarCodeTag and asks GetValueForStarCode for the
 * text to put in its place; a token that does not parse becomes an Unknown entry with an empty
 * value. GetValueForStarCode is one large switch that reads crew, dispatcher, airport, route, MEL,
 * fuel, load, time and navigation data from the specification, and for most tags it returns an
 * empty string when a piece is missing. Two helpers at the end format an airport's longest runway
 * and look up its category through a manager created for the user.
 */
using SelnoTix.Utility.ASGeometry.Coordinates;
using System;
using System.Collections.Generic;
using System.Globalization;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASNAV;
using SelnoTix.Domain.ASNAV.ExtensionMethods;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.Crew;
using SelnoTix.Domain.Crew.CrewExtensionMethods;
using SelnoTix.Domain.Crew.Entity;
using SelnoTix.Utility.ASGeometry.Formating;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.Airport;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification;
using SelnoTix.Domain.ASFlight.Mediator;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.ASFlight.TemplateHandling
{
    /// <summary>
    /// Static and without fields, so no state carries over between calls. Every value is read from
    /// the specification passed in at call time, so calling again after the specification changes
    /// gives the new values.
    /// </summary>
    public static class StarCodeMapper
    {
        /// <summary>
        /// Produces exactly one StarCode per input token, in input order. Repeated tokens are
        /// resolved again each time and are not merged. A null specification still yields one entry
        /// per token, all with empty values. A null sequence throws when the foreach starts, and a
        /// null element throws inside GetStarCode when Replace is called on it.
        /// </summary>
        public static IEnumerable<StarCode> GetStarCodes(IEnumerable<string> starCodeStrings, IEFlightSpecification flightSpecification)
        {
            // Filling a concrete list means the source sequence is enumerated once and every value
            // is looked up now. Lookups do not wait until the caller iterates the result, so later
            // changes to the specification do not show up in an already returned result.
            var starCodeList = new List<StarCode>();
            foreach (var starCodeString in starCodeStrings)
            {
                starCodeList.Add(GetStarCode(starCodeString, flightSpecification));
            }
            return starCodeList;
        }

        /// <summary>
        /// Normalises one raw token into a tag and then resolves its value. The value lookup runs
        /// only when the tag parses, so unrecognised text never reaches the large switch.
        /// </summary>
        private static StarCode GetStarCode(string starCodeString, IEFlightSpecification flightSpecification)
        {
            // The parsed tag is needed for both the value lookup and the returned StarCode, so it
            // is kept in this local.
            StarCode.StarCodeTag tag;
            // Replace removes every asterisk anywhere in the token, not only at the ends, so
            // "*CN1*" and "*C*N1*" both become "CN1". Trim then drops surrounding whitespace. This
            // TryParse overload is case sensitive, so "cn1" fails and becomes Unknown. A purely
            // numeric string parses as the underlying enum value even if no member has that value,
            // and it then falls to the switch default.
            if (!Enum.TryParse(starCodeString.Replace("*", "").Trim(), out tag))
            {
                // A parse failure is not an error here. The caller gets a placeholder tagged
                // Unknown with an empty value, which keeps the output count equal to the input
                // count.
                return new StarCode(StarCode.StarCodeTag.Unknown, string.Empty);
            }
            // Value lookup happens only for parsed tags. A tag that parses but has no case in the
            // switch, including Unknown itself, comes back as an empty string.
            var value = GetValueForStarCode(tag, flightSpecification);
            return new StarCode(tag, value);
        }

        /// <summary>
        /// Maps one tag to its display text. Crew tags read positions in the crew lists, airport
        /// tags pick an airport by digit suffix and a field by prefix, and time tags format the
        /// specification's timestamps. Several tags cast the specification to EFlightSpecification
        /// to reach members the interface lacks. The tags whose code uses the null-forgiving
        /// operator or a plain member access after that cast require the specification to be that
        /// concrete type, or the dereference throws.
        /// </summary>
        private static string GetValueForStarCode(StarCode.StarCodeTag tag, IEFlightSpecification flightSpecification)
        {
            // A missing specification short-circuits every tag to an empty string before any other
            // work, including the unit choice below.
            if (flightSpecification == null) return string.Empty;
            // Weight unit for the PLOAD and TLOAD conversions. It defaults to pounds and is
            // replaced only when the aircraft type supplies its own weight unit.
            IMassUnit unit = new Pound();
            // Each link in the chain is null-checked, so a missing aircraft, a missing type or a
            // missing unit all leave the pound default in place.
            if (flightSpecification.Aircraft?.Type?.WeightUnit != null)
            {
                unit = flightSpecification.Aircraft.Type.WeightUnit;
            }

            // Each case returns directly, so there is no fall-through between groups. Where two
            // labels share one body, such as FLTNO with REG or TXTCONFIG with CFG, both tags
            // produce the same text.
            switch (tag)
            {
                // The crew tags choose a crew type and a zero-based position in that type's list.
                // C1 is cockpit 0 and C2 is senior cabin 0. C3, C4, C7, C8 and C9 are cabin
                // attendants 0 to 4. C5 and C0 are trainees 0 and 1, and C6 is the dispatcher. The
                // C prefix gives the member id, CN the name and CNU the GSM number.
                case StarCode.StarCodeTag.C1:
                {
                    // Position in the list returned for this crew type, passed to the crew-list
                    // extension that reads the member's id.
                    var index = 0;
                    var crewMemberId = string.Empty;
                    // The null-conditional chain returns null if the aircraft state, structure or
                    // compartment list is missing. That null skips the lookup below and leaves the
                    // empty default.
                    var crewList = flightSpecification.AircraftState?.Structure?.CrewCompartmentList?.GetCrewByType(CrewType.Cockpit);
                    if (crewList != null)
                    {
                        crewMemberId = crewList.GetCrewMemberId(index);
                    }

                    return crewMemberId;
                }
                // Same cockpit crew member as C1 at position 0, but returns the member's name
                // instead of the id.
                case StarCode.StarCodeTag.CN1:
                {
                    var index = 0;
                    var crewMemberName = string.Empty;
                    var crewList = flightSpecification.AircraftState?.Structure?.CrewCompartmentList?.GetCrewByType(CrewType.Cockpit);
                    if (crewList != null)
                    {
                        crewMemberName = crewList.GetCrewMemberName(index);
                    }

                    return crewMemberName;
                }
                // Same cockpit crew member at position 0, returning the GSM number through the
                // matching list extension.
                case StarCode.StarCodeTag.CNU1:
                {
                    var index = 0;
                    var crewMemberGSM = string.Empty;
                    var crewList = flightSpecification.AircraftState?.Structure?.CrewCompartmentList?.GetCrewByType(CrewType.Cockpit);
                    if (crewList != null)
                    {
                        crewMemberGSM = crewList.GetCrewMemberGSMNumber(index);
                    }

                    return crewMemberGSM;
                }
                // Senior cabin crew at position 0. The id, name and GSM variants below differ only
                // in which extension reads the member.
                case StarCode.StarCodeTag.C2:
                {
                    var index = 0;
                    var crewMemberId = string.Empty;
                    var crewList = flightSpecification.AircraftState?.Structure?.CrewCompartmentList?.GetCrewByType(CrewType.SeniorCabin);
                    if (crewList != null)
                    {
                        crewMemberId = crewList.GetCrewMemberId(index);
                    }

                    return crewMemberId;
                }
                case StarCode.StarCodeTag.CN2:
                {
                    var index = 0;
                    var crewMemberName = string.Empty;
                    var crewList = flightSpecification.AircraftState?.Structure?.CrewCompartmentList?.GetCrewByType(CrewType.SeniorCabin);
                    if (crewList != null)
                    {
                        crewMemberName = crewList.GetCrewMemberName(index);
                    }

                    return crewMemberName;
                }
                case StarCode.StarCodeTag.CNU2:
                {
                    var index = 0;
                    var crewMemberGSM = string.Empty;
                    var crewList = flightSpecification.AircraftState?.Structure?.CrewCompartmentList?.GetCrewByType(CrewType.SeniorCabin);
                    if (crewList != null)
                    {
                        crewMemberGSM = crewList.GetCrewMemberGSMNumber(index);
                    }

                    return crewMemberGSM;
                }
                // First cabin attendant, position 0. The next cabin attendant tags jump in their
                // digit: C4 is position 1, C7 is 2, C8 is 3 and C9 is 4, because C5, C6 and C0 are
                // used for trainees and the dispatcher.
                case StarCode.StarCodeTag.C3:
                {
                    var index = 0;
                    var crewMemberId = string.Empty;
                    var crewList = flightSpecification.AircraftState?.Structure?.CrewCompartmentList?.GetCrewByType(CrewType.CabinAttendant);
                    if (crewList != null)
                    {
                        crewMemberId = crewList.GetCrewMemberId(index);
                    }

                    return crewMemberId;
                }
                case StarCode.StarCodeTag.CN3:
                {
                    var index = 0;
                    var crewMemberName = string.Empty;
                    var crewList = flightSpecification.AircraftState?.Structure?.CrewCompartmentList?.GetCrewByType(CrewType.CabinAttendant);
                    if (crewList != null)
                    {
                        crewMemberName = crewList.GetCrewMemberName(index);
                    }

                    return crewMemberName;
                }
                case StarCode.StarCodeTag.CNU3:
                {
                    var index = 0;
                    var crewMemberGSM = string.Empty;
                    var crewList = flightSpecification.AircraftState?.Structure?.CrewCompartmentList?.GetCrewByType(CrewType.CabinAttendant);
                    if (crewList != null)
                    {
                        crewMemberGSM = crewList.GetCrewMemberGSMNumber(index);
                    }

                    return crewMemberGSM;
                }
                // Second cabin attendant, position 1 in the same cabin attendant list used by C3.
                case StarCode.StarCodeTag.C4:
                {
                    var index = 1;
                    var crewMemberId = string.Empty;
                    var crewList = flightSpecification.AircraftState?.Structure?.CrewCompartmentList?.GetCrewByType(CrewType.CabinAttendant);
                    if (crewList != null)
                    {
                        crewMemberId = crewList.GetCrewMemberId(index);
                    }

                    return crewMemberId;
                }
                case StarCode.StarCodeTag.CN4:
                {
                    var index = 1;
                    var crewMemberName = string.Empty;
                    var crewList = flightSpecification.AircraftState?.Structure?.CrewCompartmentList?.GetCrewByType(CrewType.CabinAttendant);
                    if (crewList != null)
                    {
                        crewMemberName = crewList.GetCrewMemberName(index);
                    }

                    return crewMemberName;
                }
                case StarCode.StarCodeTag.CNU4:
                {
                    var index = 1;
                    var crewMemberGSM = string.Empty;
                    var crewList = flightSpecification.AircraftState?.Structure?.CrewCompartmentList?.GetCrewByType(CrewType.CabinAttendant);
                    if (crewList != null)
                    {
                        crewMemberGSM = crewList.GetCrewMemberGSMNumber(index);
                    }

                    return crewMemberGSM;
                }
                // Third cabin attendant, position 2. The tag digit 7 does not equal the position.
                case StarCode.StarCodeTag.C7:
                {
                    var index = 2;
                    var crewMemberId = string.Empty;
                    var crewList = flightSpecification.AircraftState?.Structure?.CrewCompartmentList?.GetCrewByType(CrewType.CabinAttendant);
                    if (crewList != null)
                    {
                        crewMemberId = crewList.GetCrewMemberId(index);
                    }

                    return crewMemberId;
                }
                case StarCode.StarCodeTag.CN7:
                {
                    var index = 2;
                    var crewMemberName = string.Empty;
                    var crewList = flightSpecification.AircraftState?.Structure?.CrewCompartmentList?.GetCrewByType(CrewType.CabinAttendant);
                    if (crewList != null)
                    {
                        crewMemberName = crewList.GetCrewMemberName(index);
                    }

                    return crewMemberName;
                }
                case StarCode.StarCodeTag.CNU7:
                {
                    var index = 2;
                    var crewMemberGSM = string.Empty;
                    var crewList = flightSpecification.AircraftState?.Structure?.CrewCompartmentList?.GetCrewByType(CrewType.CabinAttendant);
                    if (crewList != null)
                    {
                        crewMemberGSM = crewList.GetCrewMemberGSMNumber(index);
                    }

                    return crewMemberGSM;
                }
                // Fourth cabin attendant, position 3, read from the cabin attendant list.
                case StarCode.StarCodeTag.C8:
                {
                    var index = 3;
                    var crewMemberId = string.Empty;
                    var crewList = flightSpecification.AircraftState?.Structure?.CrewCompartmentList?.GetCrewByType(CrewType.CabinAttendant);
                    if (crewList != null)
                    {
                        crewMemberId = crewList.GetCrewMemberId(index);
                    }

                    return crewMemberId;
                }
                case StarCode.StarCodeTag.CN8:
                {
                    var index = 3;
                    var crewMemberName = string.Empty;
                    var crewList = flightSpecification.AircraftState?.Structure?.CrewCompartmentList?.GetCrewByType(CrewType.CabinAttendant);
                    if (crewList != null)
                    {
                        crewMemberName = crewList.GetCrewMemberName(index);
                    }

                    return crewMemberName;
                }
                case StarCode.StarCodeTag.CNU8:
                {
                    var index = 3;
                    var crewMemberGSM = string.Empty;
                    var crewList = flightSpecification.AircraftState?.Structure?.CrewCompartmentList?.GetCrewByType(CrewType.CabinAttendant);
                    if (crewList != null)
                    {
                        crewMemberGSM = crewList.GetCrewMemberGSMNumber(index);
                    }

                    return crewMemberGSM;
                }
                // Fifth cabin attendant, position 4, the highest position any crew tag reads.
                case StarCode.StarCodeTag.C9:
                {
                    var index = 4;
                    var crewMemberId = string.Empty;
                    var crewList = flightSpecification.AircraftState?.Structure?.CrewCompartmentList?.GetCrewByType(CrewType.CabinAttendant);
                    if (crewList != null)
                    {
                        crewMemberId = crewList.GetCrewMemberId(index);
                    }

                    return crewMemberId;
                }
                case StarCode.StarCodeTag.CN9:
                {
                    var index = 4;
                    var crewMemberName = string.Empty;
                    var crewList = flightSpecification.AircraftState?.Structure?.CrewCompartmentList?.GetCrewByType(CrewType.CabinAttendant);
                    if (crewList != null)
                    {
                        crewMemberName = crewList.GetCrewMemberName(index);
                    }

                    return crewMemberName;
                }
                case StarCode.StarCodeTag.CNU9:
                {
                    var index = 4;
                    var crewMemberGSM = string.Empty;
                    var crewList = flightSpecification.AircraftState?.Structure?.CrewCompartmentList?.GetCrewByType(CrewType.CabinAttendant);
                    if (crewList != null)
                    {
                        crewMemberGSM = crewList.GetCrewMemberGSMNumber(index);
                    }

                    return crewMemberGSM;
                }
                // First trainee, position 0 in the list returned for the trainee crew type.
                case StarCode.StarCodeTag.C5:
                {
                    var index = 0;
                    var crewMemberId = string.Empty;
                    var crewList = flightSpecification.AircraftState?.Structure?.CrewCompartmentList?.GetCrewByType(CrewType.Trainee);
                    if (crewList != null)
                    {
                        crewMemberId = crewList.GetCrewMemberId(index);
                    }

                    return crewMemberId;
                }
                case StarCode.StarCodeTag.CN5:
                {
                    var index = 0;
                    var crewMemberName = string.Empty;
                    var crewList = flightSpecification.AircraftState?.Structure?.CrewCompartmentList?.GetCrewByType(CrewType.Trainee);
                    if (crewList != null)
                    {
                        crewMemberName = crewList.GetCrewMemberName(index);
                    }

                    return crewMemberName;
                }
                case StarCode.StarCodeTag.CNU5:
                {
                    var index = 0;
                    var crewMemberGSM = string.Empty;
                    var crewList = flightSpecification.AircraftState?.Structure?.CrewCompartmentList?.GetCrewByType(CrewType.Trainee);
                    if (crewList != null)
                    {
                        crewMemberGSM = crewList.GetCrewMemberGSMNumber(index);
                    }

                    return crewMemberGSM;
                }
                // Second trainee, position 1. The digit 0 in C0, CN0 and CNU0 still means the
                // second trainee, not position 0.
                case StarCode.StarCodeTag.C0:
                {
                    var index = 1;
                    var crewMemberId = string.Empty;
                    var crewList = flightSpecification.AircraftState?.Structure?.CrewCompartmentList?.GetCrewByType(CrewType.Trainee);
                    if (crewList != null)
                    {
                        crewMemberId = crewList.GetCrewMemberId(index);
                    }

                    return crewMemberId;
                }
                case StarCode.StarCodeTag.CN0:
                {
                    var index = 1;
                    var crewMemberName = string.Empty;
                    var crewList = flightSpecification.AircraftState?.Structure?.CrewCompartmentList?.GetCrewByType(CrewType.Trainee);
                    if (crewList != null)
                    {
                        crewMemberName = crewList.GetCrewMemberName(index);
                    }

                    return crewMemberName;
                }
                case StarCode.StarCodeTag.CNU0:
                {
                    var index = 1;
                    var crewMemberGSM = string.Empty;
                    var crewList = flightSpecification.AircraftState?.Structure?.CrewCompartmentList?.GetCrewByType(CrewType.Trainee);
                    if (crewList != null)
                    {
                        crewMemberGSM = crewList.GetCrewMemberGSMNumber(index);
                    }

                    return crewMemberGSM;
                }
                // The dispatcher is not part of the crew compartments; it is read from the
                // concrete specification. With another implementation the as-cast gives null and
                // the null-conditional chain ends there.
                case StarCode.StarCodeTag.C6:
                {
                    var flightSpec = flightSpecification as EFlightSpecification;
                    return flightSpec?.Dispatcher?.CrewMemberID;
                }
                case StarCode.StarCodeTag.CN6:
                {
                    var flightSpec = flightSpecification as EFlightSpecification;
                    return flightSpec?.Dispatcher?.FullName;
                }
                case StarCode.StarCodeTag.CNU6:
                {
                    var flightSpec = flightSpecification as EFlightSpecification;
                    return flightSpec?.Dispatcher?.GSMNumber;
                }
                // Crew count summary in the form "flight-deck-side/cabin". Cockpit, senior cabin
                // and trainee counts are added together before the slash, and the cabin attendant
                // count goes after it.
                case StarCode.StarCodeTag.CV:
                {
                    var cockpitCrew = flightSpecification.AircraftState?.Structure?.CrewCompartmentList?.GetCrewByType(CrewType.Cockpit);
                    var seniorCabinCrew = flightSpecification.AircraftState?.Structure?.CrewCompartmentList?.GetCrewByType(CrewType.SeniorCabin);
                    var traineeCrew = flightSpecification.AircraftState?.Structure?.CrewCompartmentList?.GetCrewByType(CrewType.Trainee);
                    var cabinCrew = flightSpecification.AircraftState?.Structure?.CrewCompartmentList?.GetCrewByType(CrewType.CabinAttendant);

                    // Each missing list counts as 0. For example, 2 cockpit, 1 senior cabin, 0
                    // trainee and 4 cabin attendants give "3/4". With no compartment list at all
                    // the result is "0/0".
                    return $"{(cockpitCrew?.Count ?? 0) + (seniorCabinCrew?.Count ?? 0) + (traineeCrew?.Count ?? 0)}/{cabinCrew?.Count ?? 0}";
                }
                // Both labels share this body, so REG and FLTNO print the same flight number text.
                case StarCode.StarCodeTag.FLTNO:
                case StarCode.StarCodeTag.REG:
                {
                    return flightSpecification.FLTNumber ?? string.Empty;
                }
                // The flight number is passed to the string helper together with a limit of 6.
                case StarCode.StarCodeTag.REG6:
                {
                    return StarCodeStringHandler.GetFirstCharacters(flightSpecification.FLTNumber, 6);
                }
                case StarCode.StarCodeTag.COMFLIGHTNO:
                {
                    return flightSpecification.CommercialFlightNumber ?? string.Empty;
                }
                case StarCode.StarCodeTag.ATCID:
                {
                    return flightSpecification.ATCCallsign ?? string.Empty;
                }
                // The military and non-military URF identifiers are separate properties, each
                // falling back to an empty string when unset.
                case StarCode.StarCodeTag.URFM:
                {
                    return flightSpecification.URFMilitaryId ?? string.Empty;
                }
                case StarCode.StarCodeTag.URFI:
                {
                    return flightSpecification.URFId ?? string.Empty;
                }
                case StarCode.StarCodeTag.TAIL:
                {
                    return flightSpecification.Aircraft?.TailNumber ?? string.Empty;
                }
                case StarCode.StarCodeTag.ACFT:
                {
                    return flightSpecification.Aircraft?.Name ?? string.Empty;
                }
                case StarCode.StarCodeTag.ACVER:
                {
                    return flightSpecification.Aircraft?.Type?.Model ?? string.Empty;
                }
                // ICAO identifier of the aircraft type, reached through the aircraft and its type.
                case StarCode.StarCodeTag.TYPE:
                {
                    return flightSpecification.Aircraft?.Type?.ICAOId;
                }
                // Both labels return the name of the aircraft state's current configuration.
                case StarCode.StarCodeTag.TXTCONFIG:
                case StarCode.StarCodeTag.CFG:
                {
                    return flightSpecification.AircraftState?.CurrentConfiguration?.Name ?? string.Empty;
                }
                // The climb, cruise and descent tags each return the name of the matching current
                // profile on the aircraft state, or empty when the state or profile is missing.
                case StarCode.StarCodeTag.TXTCLIMB:
                {
                    return flightSpecification.AircraftState?.CurrentClimbProfile?.Name ?? string.Empty;
                }
                case StarCode.StarCodeTag.TXTCRUISE:
                {
                    return flightSpecification.AircraftState?.CurrentCruiseProfile?.Name ?? string.Empty;
                }
                case StarCode.StarCodeTag.TXTDECENT:
                {
                    return flightSpecification.AircraftState?.CurrentDescendProfile?.Name ?? string.Empty;
                }
                // The holding text is a member of the concrete specification's holding fuel
                // settings. Empty is returned when the cast fails or either object is missing.
                case StarCode.StarCodeTag.TXTHOLD:
                {
                    var flightSpec = flightSpecification as EFlightSpecification;
                    return (flightSpec?.HoldingFuelSpecification?.HoldingSpecification) ?? string.Empty;
                }
                // Airport tags choose the airport by digit suffix and the field by prefix. The
                // suffixes are 1 departure, 2 destination, 3 ALT1, 4 ALT2, 5 ERAAirport, 6 DALT, 7
                // RCFAirport and 8 RCFAlternate. The prefixes are IC identifier, I IATA code, NAME
                // name, E elevation, DA longest runway, DLAT and DLON formatted position, and A
                // category.
                case StarCode.StarCodeTag.IC1:
                {
                    return flightSpecification.DepartureAirport?.Identifier ?? string.Empty;
                }
                case StarCode.StarCodeTag.I1:
                {
                    return flightSpecification.DepartureAirport?.IATA ?? string.Empty;
                }
                case StarCode.StarCodeTag.NAME1:
                {
                    return flightSpecification.DepartureAirport?.Name ?? string.Empty;
                }
                // The null-conditional covers the whole call chain, so a missing airport yields
                // null and then an empty string. Elevation is formatted with the current culture
                // because no format provider is given.
                case StarCode.StarCodeTag.E1:
                {
                    return (flightSpecification.DepartureAirport?.AirportElevation.ToString()) ?? string.Empty;
                }
                // Runway length goes through the shared helper, which scales the value and treats
                // zero or a missing airport as empty.
                case StarCode.StarCodeTag.DA1:
                {
                    return GetLongestRunwayLength(flightSpecification.DepartureAirport);
                }
                // Latitude is formatted with the letter-and-single-precision coordinate format.
                // The longitude tags use the same format so both halves of a position match.
                case StarCode.StarCodeTag.DLAT1:
                {
                    return flightSpecification.DepartureAirport?.Position
                        .LatitudeToFormatedString(ECoordinateFormat.LetterSinglePrecisionAfterPeriod)
                        ?? string.Empty;
                }
                case StarCode.StarCodeTag.DLON1:
                {
                    return flightSpecification.DepartureAirport?.Position
                        .LongitudeToFormatedString(
                            ECoordinateFormat.LetterSinglePrecisionAfterPeriod)
                        ?? string.Empty;
                }
                // Category lookup needs both the user and the airport. The helper creates a
                // manager for that user and looks the airport up by its identifier.
                case StarCode.StarCodeTag.A1:
                {
                    return GetAirportCategoryForAirport(flightSpecification.User,
                               flightSpecification.DepartureAirport) ??
                           string.Empty;
                }
                // Suffix 2: the same fields as above, read from the destination airport.
                case StarCode.StarCodeTag.IC2:
                {
                    return flightSpecification.DestinationAirport?.Identifier ?? string.Empty;
                }
                case StarCode.StarCodeTag.I2:
                {
                    return flightSpecification.DestinationAirport?.IATA ?? string.Empty;
                }
                case StarCode.StarCodeTag.NAME2:
                {
                    return flightSpecification.DestinationAirport?.Name ?? string.Empty;
                }
                case StarCode.StarCodeTag.E2:
                {
                    return (flightSpecification.DestinationAirport?.AirportElevation.ToString()) ?? string.Empty;
                }
                case StarCode.StarCodeTag.DA2:
                {
                    return GetLongestRunwayLength(flightSpecification.DestinationAirport);
                }
                case StarCode.StarCodeTag.DLAT2:
                {
                    return flightSpecification.DestinationAirport?.Position
                               .LatitudeToFormatedString(ECoordinateFormat.LetterSinglePrecisionAfterPeriod)
                           ?? string.Empty;
                }
                case StarCode.StarCodeTag.DLON2:
                {
                    return flightSpecification.DestinationAirport?.Position
                               .LongitudeToFormatedString(
                                   ECoordinateFormat.LetterSinglePrecisionAfterPeriod)
                           ??
                           string.Empty;
                }
                case StarCode.StarCodeTag.A2:
                {
                    return GetAirportCategoryForAirport(flightSpecification.User,
                               flightSpecification.DestinationAirport) ??
                           string.Empty;
                }
                // Suffix 3: the same fields, read from the specification's ALT1 airport.
                case StarCode.StarCodeTag.IC3:
                {
                    return flightSpecification.ALT1?.Identifier ?? string.Empty;
                }
                case StarCode.StarCodeTag.I3:
                {
                    return flightSpecification.ALT1?.IATA ?? string.Empty;
                }
                case StarCode.StarCodeTag.NAME3:
                {
                    return flightSpecification.ALT1?.Name ?? string.Empty;
                }
                case StarCode.StarCodeTag.E3:
                {
                    return (flightSpecification.ALT1?.AirportElevation.ToString()) ?? string.Empty;
                }
                case StarCode.StarCodeTag.DA3:
                {
                    return GetLongestRunwayLength(flightSpecification.ALT1);
                }
                case StarCode.StarCodeTag.DLAT3:
                {
                    return flightSpecification.ALT1?.Position
                               .LatitudeToFormatedString(ECoordinateFormat.LetterSinglePrecisionAfterPeriod)
                           ?? string.Empty;
                }
                case StarCode.StarCodeTag.DLON3:
                {
                    return flightSpecification.ALT1?.Position
                               .LongitudeToFormatedString(
                                   ECoordinateFormat.LetterSinglePrecisionAfterPeriod)
                           ??
                           string.Empty;
                }
                case StarCode.StarCodeTag.A3:
                {
                    return GetAirportCategoryForAirport(flightSpecification.User,
                               flightSpecification.ALT1) ??
                           string.Empty;
                }
                // Suffix 4: the same fields, read from ALT2.
                case StarCode.StarCodeTag.IC4:
                {
                    return flightSpecification.ALT2?.Identifier ?? string.Empty;
                }
                case StarCode.StarCodeTag.I4:
                {
                    return flightSpecification.ALT2?.IATA ?? string.Empty;
                }
                case StarCode.StarCodeTag.NAME4:
                {
                    return flightSpecification.ALT2?.Name ?? string.Empty;
                }
                case StarCode.StarCodeTag.E4:
                {
                    return (flightSpecification.ALT2?.AirportElevation.ToString()) ?? string.Empty;
                }
                case StarCode.StarCodeTag.DA4:
                {
                    return GetLongestRunwayLength(flightSpecification.ALT2);
                }
                case StarCode.StarCodeTag.DLAT4:
                {
                    return flightSpecification.ALT2?.Position
                               .LatitudeToFormatedString(ECoordinateFormat.LetterSinglePrecisionAfterPeriod)
                           ?? string.Empty;
                }
                case StarCode.StarCodeTag.DLON4:
                {
                    return flightSpecification.ALT2?.Position
                               .LongitudeToFormatedString(
                                   ECoordinateFormat.LetterSinglePrecisionAfterPeriod)
                           ??
                           string.Empty;
                }
                case StarCode.StarCodeTag.A4:
                {
                    return GetAirportCategoryForAirport(flightSpecification.User,
                               flightSpecification.ALT2) ??
                           string.Empty;
                }
                // Suffix 6 selects DALT. It comes before suffix 5 in the code, but order does not
                // matter in a switch.
                case StarCode.StarCodeTag.IC6:
                {
                    return flightSpecification.DALT?.Identifier ?? string.Empty;
                }
                case StarCode.StarCodeTag.I6:
                {
                    return flightSpecification.DALT?.IATA ?? string.Empty;
                }
                case StarCode.StarCodeTag.NAME6:
                {
                    return flightSpecification.DALT?.Name ?? string.Empty;
                }
                case StarCode.StarCodeTag.E6:
                {
                    return (flightSpecification.DALT?.AirportElevation.ToString()) ?? string.Empty;
                }
                case StarCode.StarCodeTag.DA6:
                {
                    return GetLongestRunwayLength(flightSpecification.DALT);
                }
                case StarCode.StarCodeTag.DLAT6:
                {
                    return flightSpecification.DALT?.Position
                               .LatitudeToFormatedString(ECoordinateFormat.LetterSinglePrecisionAfterPeriod)
                           ?? string.Empty;
                }
                case StarCode.StarCodeTag.DLON6:
                {
                    return flightSpecification.DALT?.Position
                               .LongitudeToFormatedString(
                                   ECoordinateFormat.LetterSinglePrecisionAfterPeriod)
                           ?? string.Empty;
                }
                case StarCode.StarCodeTag.A6:
                {
                    return GetAirportCategoryForAirport(flightSpecification.User,
                               flightSpecification.DALT) ??
                           string.Empty;
                }
                // Suffix 5: the same fields, read from ERAAirport.
                case StarCode.StarCodeTag.IC5:
                {
                    return flightSpecification.ERAAirport?.Identifier ?? string.Empty;
                }
                case StarCode.StarCodeTag.I5:
                {
                    return flightSpecification.ERAAirport?.IATA ?? string.Empty;
                }
                case StarCode.StarCodeTag.NAME5:
                {
                    return flightSpecification.ERAAirport?.Name ?? string.Empty;
                }
                case StarCode.StarCodeTag.E5:
                {
                    return (flightSpecification.ERAAirport?.AirportElevation.ToString()) ?? string.Empty;
                }
                case StarCode.StarCodeTag.DA5:
                {
                    return GetLongestRunwayLength(flightSpecification.ERAAirport);
                }
                case StarCode.StarCodeTag.DLAT5:
                {
                    return flightSpecification.ERAAirport?.Position
                               .LatitudeToFormatedString(ECoordinateFormat.LetterSinglePrecisionAfterPeriod)
                           ?? string.Empty;
                }
                case StarCode.StarCodeTag.DLON5:
                {
                    return flightSpecification.ERAAirport?.Position
                               .LongitudeToFormatedString(
                                   ECoordinateFormat.LetterSinglePrecisionAfterPeriod)
                           ?? string.Empty;
                }
                case StarCode.StarCodeTag.A5:
                {
                    return GetAirportCategoryForAirport(flightSpecification.User,
                               flightSpecification.ERAAirport) ??
                           string.Empty;
                }
                // Suffix 7: the same fields, read from RCFAirport.
                case StarCode.StarCodeTag.IC7:
                {
                    return flightSpecification.RCFAirport?.Identifier ?? string.Empty;
                }
                case StarCode.StarCodeTag.I7:
                {
                    return flightSpecification.RCFAirport?.IATA ?? string.Empty;
                }
                case StarCode.StarCodeTag.NAME7:
                {
                    return flightSpecification.RCFAirport?.Name ?? string.Empty;
                }
                case StarCode.StarCodeTag.E7:
                {
                    return (flightSpecification.RCFAirport?.AirportElevation.ToString()) ?? string.Empty;
                }
                case StarCode.StarCodeTag.DA7:
                {
                    return GetLongestRunwayLength(flightSpecification.RCFAirport);
                }
                case StarCode.StarCodeTag.DLAT7:
                {
                    return flightSpecification.RCFAirport?.Position
                               .LatitudeToFormatedString(ECoordinateFormat.LetterSinglePrecisionAfterPeriod)
                           ?? string.Empty;
                }
                case StarCode.StarCodeTag.DLON7:
                {
                    return flightSpecification.RCFAirport?.Position
                               .LongitudeToFormatedString(
                                   ECoordinateFormat.LetterSinglePrecisionAfterPeriod)
                           ?? string.Empty;
                }
                case StarCode.StarCodeTag.A7:
                {
                    return GetAirportCategoryForAirport(flightSpecification.User,
                               flightSpecification.RCFAirport) ??
                           string.Empty;
                }
                // Suffix 8: the same fields, read from RCFAlternate.
                case StarCode.StarCodeTag.IC8:
                {
                    return flightSpecification.RCFAlternate?.Identifier ?? string.Empty;
                }
                case StarCode.StarCodeTag.I8:
                {
                    return flightSpecification.RCFAlternate?.IATA ?? string.Empty;
                }
                case StarCode.StarCodeTag.NAME8:
                {
                    return flightSpecification.RCFAlternate?.Name ?? string.Empty;
                }
                case StarCode.StarCodeTag.E8:
                {
                    return (flightSpecification.RCFAlternate?.AirportElevation.ToString()) ?? string.Empty;
                }
                case StarCode.StarCodeTag.DA8:
                {
                    return GetLongestRunwayLength(flightSpecification.RCFAlternate);
                }
                case StarCode.StarCodeTag.DLAT8:
                {
                    return flightSpecification.RCFAlternate?.Position
                               .LatitudeToFormatedString(ECoordinateFormat.LetterSinglePrecisionAfterPeriod)
                           ?? string.Empty;
                }
                case StarCode.StarCodeTag.DLON8:
                {
                    return flightSpecification.RCFAlternate?.Position
                               .LongitudeToFormatedString(
                                   ECoordinateFormat.LetterSinglePrecisionAfterPeriod)
                           ?? string.Empty;
                }
                case StarCode.StarCodeTag.A8:
                {
                    return GetAirportCategoryForAirport(flightSpecification.User,
                               flightSpecification.RCFAlternate) ??
                           string.Empty;
                }
                // Only a company flight route produces text. Any other route type, a missing route
                // or a non-concrete specification gives an empty string.
                case StarCode.StarCodeTag.ROUTE:
                {
                    var flightSpec = flightSpecification as EFlightSpecification;
                    var route = flightSpec?.FlightRoute as ECompanyFlightRoute;
                    var returnValue = string.Empty;
                    if (route is not null)
                    {
                        // There is a space between name and type but none between type and
                        // variant. A name N, type T and variant V therefore print as "N TV".
                        returnValue = $"{route.RouteName} {route.RouteType}{route.RouteVariant}";
                    }
                    return returnValue;
                }
                // The MEL specification may be null here, because of the as-cast or an unset
                // property. It is passed through as is, and MMelManager builds the text.
                case StarCode.StarCodeTag.MELINFO:
                {
                    var flightSpec = flightSpecification as EFlightSpecification;
                    return MMelManager.GetMelInfoString(flightSpec?.MelSpecification);
                }
                case StarCode.StarCodeTag.MELITEMNO:
                {
                    var flightSpec = flightSpecification as EFlightSpecification;
                    return MMelManager.GetMelItemsString(flightSpec?.MelSpecification);
                }
                // The contingency percentage gets a percent sign appended. A value of 5 prints
                // "5%", and a missing contingency setting gives an empty string. The specification
                // must be the concrete type.
                case StarCode.StarCodeTag.CONT:
                {
                    var flightSpec = flightSpecification as EFlightSpecification;
                    var returnValue = string.Empty;
                    if (flightSpec!.ContigencySpecification != null)
                    {
                        returnValue = flightSpec.ContigencySpecification.ContigencyPercentage + "%";
                    }
                    return returnValue;
                }
                // Formatting uses the invariant culture, so a deviation of 2.5 prints "2.5" even
                // where the current culture uses a decimal comma. The fuel burn deviation below
                // follows the same rule.
                case StarCode.StarCodeTag.PCTSD:
                {
                    var flightSpec = flightSpecification as EFlightSpecification;
                    var returnValue = flightSpec!.AircraftSpeedDeviation;
                    return returnValue.ToString(CultureInfo.InvariantCulture);
                }
                case StarCode.StarCodeTag.PCTFD:
                {
                    var flightSpec = flightSpecification as EFlightSpecification;
                    var returnValue = flightSpec!.AircraftFuelBurnDeviation;
                    return returnValue.ToString(CultureInfo.InvariantCulture);
                }
                // Each of the three free-text parts is passed to the string helper with a limit of
                // 60. The specification must be the concrete type.
                case StarCode.StarCodeTag.FREETEXT1:
                {
                    var flightSpec = flightSpecification as EFlightSpecification;
                    var returnValue = StarCodeStringHandler.GetFirstCharacters(flightSpec!.OfpFreeTextPart1,60);
                    return returnValue;
                }
                case StarCode.StarCodeTag.FREETEXT2:
                {
                    var flightSpec = flightSpecification as EFlightSpecification;
                    var returnValue = StarCodeStringHandler.GetFirstCharacters(flightSpec!.OfpFreeTextPart2,60);
                    return returnValue;
                }
                case StarCode.StarCodeTag.FREETEXT3:
                {
                    var flightSpec = flightSpecification as EFlightSpecification;
                    var returnValue = StarCodeStringHandler.GetFirstCharacters(flightSpec!.OfpFreeTextPart3,60);
                    return returnValue;
                }
                // Passenger load is printed only for load type "1". Any other selected load type
                // returns empty.
                case StarCode.StarCodeTag.PLOAD:
                {
                    var flightSpec = flightSpecification as EFlightSpecification;
                    // A missing selected load type counts as type "1". The TypeId is compared as
                    // text, so the check depends on its ToString output.
                    if ((flightSpec!.SelectedLoadType == null ? "1" : flightSpec.SelectedLoadType.TypeId.ToString()) ==
                        "1")
                    {
                        // The passenger compartment list must be the concrete EPaxCompartmentList
                        // for TotalWeight to be reached. The weight is converted to the unit
                        // chosen at the top of the method.
                        var returnValue = (flightSpec.AircraftState.Structure.PaxCompartmentList as EPaxCompartmentList).TotalWeight
                            .In(unit, 0);
                        return returnValue.ToString();
                    }

                    return string.Empty;
                }
                // For load type "1", the total is built from cargo and passenger weights. Any
                // other load type reads the specification's PayLoad. A missing selected load type
                // counts as "1", as in PLOAD.
                case StarCode.StarCodeTag.TLOAD:
                {
                    var flightSpec = flightSpecification as EFlightSpecification;
                    if ((flightSpec!.SelectedLoadType == null ? "1" : flightSpec.SelectedLoadType.TypeId.ToString()) ==
                        "1")
                    {
                        // Cargo luggage weight and passenger weight are each converted with a
                        // precision argument of -1 and added. The sum is then rounded with
                        // Math.Round, which by default sends exact midpoints to the even
                        // neighbour.
                        return (Math.Round(
                            (flightSpec.AircraftState.Structure.CargoCompartmentList.TotalCargoLuggageWeight()
                                 .In(unit, -1))
                            + ((flightSpec.AircraftState.Structure.PaxCompartmentList as EPaxCompartmentList).TotalWeight.In(unit, -1))))
                            .ToString();
                    }
                    else
                    {
                        // Payload conversion uses the same unit and precision argument as PLOAD,
                        // so both tags format alike.
                        var returnValue = flightSpec.PayLoad.In(unit, 0);
                        return returnValue.ToString();
                    }
                }
                // Departure date tags all read DepartureTime and differ only in pattern. DOF is
                // two-digit year, month and day with no separators, and FDOF below reverses that
                // to day, month, two-digit year. These patterns have no separators, so they do not
                // depend on the current culture.
                case StarCode.StarCodeTag.DOF:
                {
                    var flightSpec = flightSpecification;
                    var returnValue = flightSpec.DepartureTime;
                    return returnValue.ToString("yyMMdd");
                }
                case StarCode.StarCodeTag.LDOF:
                {
                    var flightSpec = flightSpecification;
                    var returnValue = flightSpec.DepartureTime;
                    // Dots in this pattern are literal, so the output is day.month.four-digit-year
                    // in every culture.
                    return returnValue.ToString("dd.MM.yyyy");
                }
                case StarCode.StarCodeTag.MDOF:
                {
                    var flightSpec = flightSpecification;
                    var returnValue = flightSpec.DepartureTime;
                    // The en-US culture fixes the month abbreviation to English, and upper-casing
                    // gives a day, three capital letters and a two-digit year.
                    return returnValue.ToString("ddMMMyy",
                        new CultureInfo("en-US")).ToUpperInvariant();
                }
                // In custom date patterns "/" is replaced by the current culture's date separator,
                // while "-" stays literal. The output can therefore vary with culture.
                case StarCode.StarCodeTag.SDOF:
                {
                    var flightSpec = flightSpecification;
                    var returnValue = flightSpec.DepartureTime;
                    return returnValue.ToString("dd/MM-yyyy");
                }
                case StarCode.StarCodeTag.FDOF:
                {
                    var flightSpec = flightSpecification;
                    var returnValue = flightSpec.DepartureTime;
                    return returnValue.ToString("ddMMyy");
                }
                // The DATE, DTIME and TIME tags read the creation timestamp, not the departure
                // time.
                case StarCode.StarCodeTag.DATE:
                {
                    var flightSpec = flightSpecification;
                    var returnValue = flightSpec.CreatedDateTime;
                    return returnValue.ToString("dd-MM-yyyy");
                }
                // Day of month followed by 24-hour hour and minute with no separators, giving six
                // digits.
                case StarCode.StarCodeTag.DTIME:
                {
                    var flightSpec = flightSpecification;
                    var returnValue = flightSpec.CreatedDateTime;
                    return returnValue.ToString("ddHHmm");
                }
                // In custom patterns ":" is replaced by the current culture's time separator. The
                // HH:mm patterns below behave the same.
                case StarCode.StarCodeTag.TIME:
                {
                    var flightSpec = flightSpecification;
                    var returnValue = flightSpec.CreatedDateTime;
                    return returnValue.ToString("HH:mm:ss");
                }
                // STD and ETD both format DepartureTime.
                case StarCode.StarCodeTag.STD:
                {
                    var flightSpec = flightSpecification;
                    var returnValue = flightSpec.DepartureTime;
                    return returnValue.ToString("HH:mm");
                }
                // A scheduled arrival equal to its type's default value counts as unset, and the
                // estimated arrival is used instead.
                case StarCode.StarCodeTag.STA:
                {
                    var flightSpec = flightSpecification;
                    var returnValue = flightSpec.ScheduledTimeOfArrival;
                    if (returnValue == default)
                    {
                        returnValue = flightSpec.EstimatedArrivalTime;
                    }

                    return returnValue.ToString("HH:mm");
                }
                case StarCode.StarCodeTag.ETD:
                {
                    var flightSpec = flightSpecification;
                    var returnValue = flightSpec.DepartureTime;
                    return returnValue.ToString("HH:mm");
                }
                case StarCode.StarCodeTag.ETA:
                {
                    var flightSpec = flightSpecification;
                    var returnValue = flightSpec.EstimatedArrivalTime;
                    return returnValue.ToString("HH:mm");
                }
                // An unset estimated ALT1 arrival prints as empty rather than as the formatted
                // default value. The specification must be the concrete type because the cast
                // result is dereferenced directly.
                case StarCode.StarCodeTag.ETA1:
                {
                    var flightSpec = flightSpecification as EFlightSpecification;
                    var returnValue = flightSpec.EstimatedArrivalTimeALT1;
                    if (returnValue == default)
                    {
                        return string.Empty;
                    }

                    return returnValue.ToString("HH:mm");
                }
                // Same rule as ETA1, applied to the ALT2 estimated arrival time.
                case StarCode.StarCodeTag.ETA2:
                {
                    var flightSpec = flightSpecification as EFlightSpecification;
                    var returnValue = flightSpec.EstimatedArrivalTimeALT2;
                    if (returnValue == default)
                    {
                        return string.Empty;
                    }

                    return returnValue.ToString("HH:mm");
                }
                // Local time tags require the airport's local-time object to exist and to report
                // success. Only then does it convert the given timestamp to local "HH:mm";
                // otherwise the result is empty. LSTD and LETD both convert DepartureTime.
                case StarCode.StarCodeTag.LSTD:
                {
                    var flightSpec = flightSpecification as EFlightSpecification;
                    if (flightSpec?.DepartureLocalTime != null && flightSpec.DepartureLocalTime.Succes)
                    {
                        return flightSpec.DepartureLocalTime.GetLocalTimeString(flightSpec.DepartureTime, "HH:mm");
                    }

                    return string.Empty;
                }
                // The destination local-time object converts the scheduled arrival here, without
                // the fallback to the estimated time that STA uses.
                case StarCode.StarCodeTag.LSTA:
                {
                    var flightSpec = flightSpecification as EFlightSpecification;
                    if (flightSpec?.DestintationLocalTime != null && flightSpec.DestintationLocalTime.Succes)
                    {
                        return flightSpec.DestintationLocalTime.GetLocalTimeString(flightSpec.ScheduledTimeOfArrival,
                            "HH:mm");
                    }

                    return string.Empty;
                }
                case StarCode.StarCodeTag.LETD:
                {
                    var flightSpec = flightSpecification as EFlightSpecification;
                    if (flightSpec?.DepartureLocalTime != null && flightSpec.DepartureLocalTime.Succes)
                    {
                        return flightSpec.DepartureLocalTime.GetLocalTimeString(flightSpec.DepartureTime, "HH:mm");
                    }

                    return string.Empty;
                }
                // Same destination local-time object as LSTA, but it converts the estimated
                // arrival time.
                case StarCode.StarCodeTag.LETA:
                {
                    var flightSpec = flightSpecification as EFlightSpecification;
                    if (flightSpec?.DestintationLocalTime != null && flightSpec.DestintationLocalTime.Succes)
                    {
                        return flightSpec.DestintationLocalTime.GetLocalTimeString(flightSpec.EstimatedArrivalTime,
                            "HH:mm");
                    }

                    return string.Empty;
                }
                // Besides a successful local-time object, the ALT1 arrival must not be its default
                // value, so an unset time never converts to a misleading local time.
                case StarCode.StarCodeTag.LETA1:
                {
                    var flightSpec = flightSpecification as EFlightSpecification;
                    if (flightSpec?.ALT1LocalTime != null && flightSpec.ALT1LocalTime.Succes)
                    {
                        if (flightSpec.EstimatedArrivalTimeALT1 != default)
                        {
                            return flightSpec.ALT1LocalTime.GetLocalTimeString(flightSpec.EstimatedArrivalTimeALT1,
                                "HH:mm");
                        }
                    }

                    return string.Empty;
                }
                // Same checks as LETA1, using the ALT2 local-time object and the ALT2 estimated
                // arrival.
                case StarCode.StarCodeTag.LETA2:
                {
                    var flightSpec = flightSpecification as EFlightSpecification;
                    if (flightSpec?.ALT2LocalTime != null && flightSpec.ALT2LocalTime.Succes)
                    {
                        if (flightSpec.EstimatedArrivalTimeALT2 != default)
                        {
                            return flightSpec.ALT2LocalTime.GetLocalTimeString(flightSpec.EstimatedArrivalTimeALT2,
                                "HH:mm");
                        }
                    }

                    return string.Empty;
                }
                // Returns the name of the user's current account, or empty when there is no user
                // or the name is null.
                case StarCode.StarCodeTag.USER:
                {
                    var flightSpec = flightSpecification;
                    return flightSpec?.User?.CurrentAccount.Name ?? string.Empty;
                }
                // The navigation data set is chosen from the departure time. A null result gives
                // an empty string, otherwise the data set's legacy name is returned through the
                // extension method called in static form.
                case StarCode.StarCodeTag.NAV:
                {
                    var flightSpec = flightSpecification;
                    var returnValue = NAVDataHelper.GetLatestValidNAV2DataSet(flightSpec.DepartureTime, false);
                    if (returnValue != null)
                    {
                        return Nav2DataExtensionMethods.LegacyName(returnValue);
                    }

                    return string.Empty;
                }
                // The flight level is printed with its default ToString and no fallback.
                case StarCode.StarCodeTag.FL:
                {
                    var flightSpec = flightSpecification;
                    return flightSpec!.Flightlevel.ToString();
                }
                // The ALT1 flight level is printed only when an ALT1 airport is set. The ALT2 case
                // below applies the same rule.
                case StarCode.StarCodeTag.FLA1:
                {
                    var flightSpec = flightSpecification;
                    if (flightSpec?.ALT1 != null)
                    {
                        return flightSpec.FlightlevelAlt1.ToString();
                    }

                    return string.Empty;
                }
                case StarCode.StarCodeTag.FLA2:
                {
                    var flightSpec = flightSpecification;
                    if (flightSpec?.ALT2 != null)
                    {
                        return flightSpec.FlightlevelAlt2.ToString();
                    }

                    return string.Empty;
                }
                // Unknown and any parsed tag without a case above end here with an empty string.
                default:
                    return string.Empty;
            }
        }

        /// <summary>
        /// Formats the longest runway of an airport, returning empty for a missing airport or a
        /// zero length.
        /// </summary>
        private static string GetLongestRunwayLength(IAirport airport)
        {
            if (airport == null) return string.Empty;
            // The stored length is multiplied by 100 before printing, so a stored 32 becomes
            // "3200". The result is formatted with the current culture.
            var returnValue = airport.LongestRunwayLength * 100;
            // A zero length prints as empty rather than "0". Because the check runs after
            // multiplying, zero is the only input that gives empty.
            if (returnValue == 0)
            {
                return string.Empty;
            }

            return returnValue.ToString();
        }

        /// <summary>
        /// Category lookup returns empty unless both a user and an airport are given, and also when
        /// no extra information exists for the airport.
        /// </summary>
        private static string GetAirportCategoryForAirport(IUser user, IAirport airport)
        {
            if (user == null || airport == null) return string.Empty;
            // A new manager instance is created for the user on every call. The airport's
            // Identifier is used as its ICAO code for the lookup, and a missing record or category
            // falls back to an empty string.
            return (MAdditionalAirportInformationManager.CreateManagerInstance(user)
                    .GetAdditionalAirportInfoByAirportICAOCode(airport.Identifier)?
                    .AirportCategory)
                   ?? string.Empty;
        }
    }
}
