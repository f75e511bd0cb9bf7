/*
 * Converts flight drafts (DTOFlightDraft) into EFlightSpecification objects and back again.
 * ConvertToFlightSpec first resolves the user, the aircraft and the airports. It then builds the
 * main, alternate and DALT routes through a route controller and applies the flight levels. After
 * that it passes the remaining draft sections to the Set* helpers, which write into the
 * specification and its aircraft state. ToDTOFlightSpec goes the other way, using the Map* and
 * ToDTO* helpers to flatten airports, aircraft state, routes, fuel, ETOPS circles and crew into
 * DTO objects. The class keeps no fields; repositories, airport managers, loggers and route
 * controllers are fetched through static accessors on each call, and the order of steps in
 * ConvertToFlightSpec matters because later helpers read what earlier steps set.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using ASInterfaces.UserInterfaces;

using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.Aircraft.Entity.Profiles;
using SelnoTix.Domain.Airport;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.Entity;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification.FlightRules;
using SelnoTix.Domain.ASFlight.Entity.FlightTaxi;
using SelnoTix.Domain.Crew;
using SelnoTix.Domain.ASRoute.FlightRouteController;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.ASRoute.Route_entities;
using SelnoTix.Domain.ASRoute.Entity;
using SelnoTix.Domain.ServiceInterfaces.Entity;
using SelnoTix.Domain.ASRoute.ExtentionMethods;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Length;

using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.Enums;
using ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Utility.ASErrorHandling;
using ConfigurationUtilities;
using System.Globalization;

namespace SelnoTix.Domain.DraftFlight.Mediator
{
    /// <summary>
    /// Static converter with no fields of its own. Every method works only on its arguments and on
    /// services reached through static accessors, so calls share no state with each other.
    /// </summary>
    public static class DTOFlightDraftConverter
    {
        /// <summary>
        /// Builds a new EFlightSpecification from a draft. The user comes from the draft when an
        /// installed user matches, otherwise from defaultUser. The aircraft state is set first,
        /// then airports, routes, flight levels, wind, configurations, fuel, loads, crew, item 18,
        /// ETOPS data and local times. The finished specification is returned; aircraft lookup can
        /// throw ASAircraftDataLoadException.
        /// </summary>
        public static EFlightSpecification ConvertToFlightSpec(DTOFlightDraft flightDraft, IUser defaultUser)
        {
            IUser user;
            // TryGetAssociatedUser returns false for incomplete DTO users, unmatched users,
            // ambiguous matches and lookup errors, so every one of those cases ends up using
            // defaultUser.
            if(!TryGetAssociatedUser(flightDraft.User, out user))
            {
                user = defaultUser;
            }

            // A new Guid is generated on every call, so converting the same draft twice gives two
            // specifications with different identities.
            EFlightSpecification flightSpec = new EFlightSpecification(user, Guid.NewGuid());
            // The flag is cleared before any airport or route is assigned; the draft's levels are
            // applied explicitly further down with EFlightLevelSource.User.
            flightSpec.ShouldInitializeFlightlevel = false;
            // The aircraft repository comes from the resolved user's application instance, and the
            // airport manager is obtained for the draft's departure time and that same user, so
            // lookups follow whichever user was chosen above.
            IMAircraftRepository aircraftRepository = ASConfiguration.EApplication.UserInstance(user).AircraftManager.GetAircraftRepository();
            IAirportManager airportManager = AirportManager.GetInstance(flightDraft.DepartureTime, user);

            EAircraft aircraft = null;
            // The repository is queried only when the draft names an aircraft; a missing or blank
            // name leaves aircraft null without any error.
            if(!string.IsNullOrWhiteSpace(flightDraft.Aircraft?.AircraftName))
            {
                aircraft = aircraftRepository.GetAircraft(flightDraft.Aircraft.AircraftName) as EAircraft;
                // An unknown aircraft throws only when the draft's account ICAO differs from the
                // default user's current account. When the accounts match, conversion goes on with
                // no aircraft and therefore no aircraft state.
                if (aircraft == null && flightDraft.User.Account.AccountICAO != defaultUser.CurrentAccount.ICAO_ID)
                {
                    throw new ASAircraftDataLoadException(string.Format(SelnoTix.Domain.DraftFlight.Resources.TextResources.CouldNotLoadAircraft_MismatchUser, flightDraft.Aircraft?.AircraftName, flightDraft.User?.Account?.AccountICAO));
                }
            }

            // AircraftState is what SetConfigurations, the compartment setters and crew loading
            // write into; when it stays null those helpers skip their work or only log.
            if(aircraft != null)
            {
                flightSpec.AircraftState = aircraft.CreateStateObject();
            }

            // Each airport is resolved by GetAirport (IATA, then ICAO identifier, then name); an
            // unresolved or absent airport becomes null, and CreateFlightRoute returns null for
            // any route touching a null airport.
            flightSpec.DepartureAirport = GetAirport(flightDraft.DepartureAirport, airportManager);
            flightSpec.DestinationAirport = GetAirport(flightDraft.DestinationAirport, airportManager);
            flightSpec.DALT = GetAirport(flightDraft.DALT, airportManager);
            flightSpec.ALT1 = GetAirport(flightDraft.ALT1, airportManager);
            flightSpec.ALT2 = GetAirport(flightDraft.ALT2, airportManager);

            // Runway identifiers are read after the airports are assigned and fall back to an
            // empty string when the specification has no runway for that airport; they feed the
            // SID/STAR calculation specifications below.
            string departureRunwayIdentifier = flightSpec.DepartureRunway == null ? string.Empty : flightSpec.DepartureRunway.Identifier;
            string destRunwayIdentifier = flightSpec.DestinationRunway == null ? string.Empty : flightSpec.DestinationRunway.Identifier;

            // The main route is rebuilt from the draft's route text. Flight rules come from the
            // draft's ATC data, or IFR when the draft has none.
            if(flightDraft.FlightRoute != null)
            {
                IESIDSTARCalculationSpecification sidStarCalculationSpecification = (flightSpec as IEFlightSpecification).GetSidStarCalculationSpecification(departureRunwayIdentifier, destRunwayIdentifier);
                EDTOATCFlightRules flightRules = flightDraft.ATCData == null ? EDTOATCFlightRules.IFR : flightDraft.ATCData.FlightRules;
                flightSpec.FlightRoute = CreateFlightRoute(flightSpec.User, flightDraft.FlightRoute, flightRules, flightSpec.DepartureAirport, flightSpec.DestinationAirport, flightSpec.DepartureTime, sidStarCalculationSpecification);
            }

            // ALT1 needs both an airport DTO and a route DTO. Its SID/STAR specification runs from
            // the destination runway to the ALT1 runway, and its flight rules are derived from the
            // destination rules by GetAlternateFlightRules.
            if(flightDraft.ALT1 != null && flightDraft.ALT1Route != null)
            {
                string ALT1RunwayIdentifier = flightSpec.ALT1Runway == null ? string.Empty : flightSpec.ALT1Runway.Identifier;
                IESIDSTARCalculationSpecification sidStarCalculationSpecification = (flightSpec as IEFlightSpecification).GetSidStarCalculationSpecification(destRunwayIdentifier, ALT1RunwayIdentifier);
                EDTOATCFlightRules flightRules = flightDraft.ATCData == null ? EDTOATCFlightRules.IFR : GetAlternateFlightRules(flightDraft.ATCData.FlightRules);
                flightSpec.ALT1Route = CreateFlightRoute(flightSpec.User, flightDraft.ALT1Route, flightRules, flightSpec.DestinationAirport, flightSpec.ALT1, flightSpec.DepartureTime, sidStarCalculationSpecification);
            }

            if (flightDraft.ALT2 != null && flightDraft.ALT2Route != null)
            {
                string rwOutbound = destRunwayIdentifier;
                string rwInbound = flightSpec.ALT2Runway == null ? string.Empty : flightSpec.ALT2Runway.Identifier;

                // Under the NON-JAR calculation with an ALT1 present, the outbound runway for the
                // ALT2 SID/STAR specification is taken from ALT1 instead of the destination; the
                // route itself is still built from the destination airport to ALT2.
                if (flightSpec.UseNONJARCalculation && flightSpec.ALT1 != null)
                {
                    rwOutbound = flightSpec.ALT1Runway == null ? string.Empty : flightSpec.ALT1Runway.Identifier;
                }

                var sidStarCalculationSpecification = flightSpec.GetSidStarCalculationSpecification(rwOutbound, rwInbound);
                var flightRules = flightDraft.ATCData == null ? EDTOATCFlightRules.IFR : GetAlternateFlightRules(flightDraft.ATCData.FlightRules);
                flightSpec.ALT2Route = CreateFlightRoute(flightSpec.User, flightDraft.ALT2Route, flightRules, flightSpec.DestinationAirport, flightSpec.ALT2, flightSpec.DepartureTime, sidStarCalculationSpecification);
            }

            // The DALT route is always built with IFR rules and runs from the departure airport.
            // When DALT did not resolve, CreateFlightRoute receives a null airport and the route
            // becomes null.
            if(flightDraft.DALTRoute != null)
            {
                string DALTRunwayIdentifier = flightSpec.DALTRunway == null ? string.Empty : flightSpec.DALTRunway.Identifier;
                IESIDSTARCalculationSpecification sidStarCalculationSpecification = (flightSpec as IEFlightSpecification).GetSidStarCalculationSpecification(departureRunwayIdentifier, DALTRunwayIdentifier);
                EDTOATCFlightRules flightRules = EDTOATCFlightRules.IFR;
                flightSpec.DALTRoute = CreateFlightRoute(flightSpec.User, flightDraft.DALTRoute, flightRules, flightSpec.DepartureAirport, flightSpec.DALT, flightSpec.DepartureTime, sidStarCalculationSpecification);
            }

            // The levels must be set before SetFuelData, because the RCF routes built there read
            // flightSpec.Flightlevel.
            flightSpec.SetFlightLevel(flightDraft.Flightlevel, EFlightLevelSource.User);
            ASLog logger = ASLogManager.Instance.GetLogger(typeof(DTOFlightDraftConverter));
            logger.Info("Setting Flightlevel: " + flightSpec.Flightlevel.ToString());
            flightSpec.SetFlightLevelAlt1(flightDraft.FlightlevelAlt1, EFlightLevelSource.User);
            flightSpec.SetFlightLevelAlt2(flightDraft.FlightlevelAlt2, EFlightLevelSource.User);
            flightSpec.SetFlightLevelDAlt(flightDraft.FlightlevelDAlt, EFlightLevelSource.User);

            // The wind type is recreated by reflection from the stored class name; see
            // ToASWindType.
            flightSpec.SelectedWindType = ToASWindType(flightDraft.SelectedWindType);
            flightSpec.SelectedWindTypeValue = flightDraft.SelectedWindTypeValue;

            // Configurations and cruise profile are applied to the aircraft state first.
            // SetFuelData then uses the already resolved airports, user and flight level.
            SetConfigurations(flightDraft, flightSpec);
            SetFuelData(flightDraft, flightSpec, airportManager);

            // Cargo runs before pax: a non-zero cargo load clears StandardLuggageEnabled, but
            // SetPaxCompartmentList then assigns that flag from the draft whenever the draft
            // carries a pax list and the aircraft state has one.
            SetCargoCompartmentList(flightDraft, flightSpec);
            SetPaxCompartmentList(flightDraft, flightSpec);
            SetCrewCompartmentList(flightDraft, flightSpec);

            // Item 18 is locked, cleared and re-appended from the draft's text in one step.
            SetATCItem18Code(flightDraft.ATCItem18Code, flightSpec);

            flightSpec.FLTNumber = flightDraft.FLTNumber;

            flightSpec.DepartureTime = flightDraft.DepartureTime;

            flightSpec.ShouldCarryMaxCargo = flightDraft.ShouldCarryMaxCargo;
            flightSpec.AllowCargoOffLoad = flightDraft.AllowCargoOffload;

            // EtopsAlternates is a run of 4-character airport codes with no separator. For
            // example, an 8-character string gives Range(0, 2), which yields the substrings at
            // offsets 0 and 4.
            flightSpec.IsExOPSFlight = flightDraft.UseETOPS;
            string etopsAlternates = flightDraft.EtopsAlternates;
            if (!String.IsNullOrEmpty(etopsAlternates))
            {
                // A length that is not a multiple of four, such as 10, is rejected as a whole with
                // a warning and ExOPSAirportList is left unchanged.
                if (etopsAlternates.Length % 4 == 0)
                {
                    var AirportCodes = Enumerable.Range(0, etopsAlternates.Length / 4)
                        .Select(i => etopsAlternates.Substring(i * 4, 4));

                    List<IAirport> airports = new List<IAirport>();
                    foreach (string airportCode in AirportCodes)
                    {
                        // Codes that GetAirportByICAO cannot resolve are logged and skipped, so
                        // the resulting list can be shorter than the string implies.
                        var airport = airportManager.GetAirportByICAO(airportCode);
                        if (airport != null)
                        {
                            airports.Add(airport);
                        }
                        else
                        {
                            logger.WarningFormat("Unidentifiable ETOPS airport found, {0}, ignoring", airportCode);
                        }
                    }
                    flightSpec.ExOPSAirportList = airports;
                } else
                {
                    logger.WarningFormat("ETOPS airport string is in illegal format");
                }
            }
          
            // ETOPS circles are rebuilt from the aircraft's certificates plus the draft's display
            // flags; with no aircraft this does nothing.
            SetETOPSCircleList(aircraft, flightDraft, flightSpec);

            flightSpec.IncludeEETInATCRemarks = flightDraft.IncludeEETInATCRemarks;
            // An empty or unparsable type-of-flight name yields null.
            flightSpec.ATCTypeOfFlight = ToATCTypeOfFlight(flightDraft.TypeOfFlightEnum);
            flightSpec.NumberOfAircrafts = flightDraft.NumberOfAircrafts;
            flightSpec.ATCCallsign = flightDraft.ATCCallsign;
            flightSpec.AutoManual = flightDraft.AutoManual;
            logger.Debug("Local time");
            // Local times are created only when SetLocalTimeForAirports reports that the feature
            // is on and at least one relevant airport has no successful local time.
            if (flightSpec is EFlightSpecification && SetLocalTimeForAirports((EFlightSpecification)flightSpec))
            {
                new SelnoTix.Domain.Flight.ASLocalTimeAdapter().CreateLocalTimeForAirports((EFlightSpecification)flightSpec);
            }
            return flightSpec;
        }

        /// <summary>
        /// Derives the alternate's flight rules from the destination's. Example: a destination
        /// flown VFRThenIFR arrives under IFR, so the alternate gets IFR; IFRThenVFR arrives VFR,
        /// so the alternate gets VFR. Unlisted values fall back to IFR.
        /// </summary>
        private static EDTOATCFlightRules GetAlternateFlightRules(EDTOATCFlightRules destinationFlightRules)
        {
            switch (destinationFlightRules)
            {
                // If destination is IFR or VFRThenIFR, alternate should be IFR
                case EDTOATCFlightRules.IFR:
                case EDTOATCFlightRules.VFRThenIFR:
                    return EDTOATCFlightRules.IFR;
                // If destination is VFR or IFRThenVFR, alternate should be VFR
                case EDTOATCFlightRules.VFR:
                case EDTOATCFlightRules.IFRThenVFR:
                    return EDTOATCFlightRules.VFR;
                default:
                    return EDTOATCFlightRules.IFR;
            }
        }

        /// <summary>
        /// Builds a DTOFlightDraft from a specification, the reverse of ConvertToFlightSpec.
        /// Airports, aircraft state, routes and levels are mapped first by helpers, followed by
        /// scalar fields, ETOPS data, wind, fuel, user and dispatcher.
        /// </summary>
        internal static DTOFlightDraft ToDTOFlightSpec(EFlightSpecification flightSpec)
        {
            var flightDraft = new DTOFlightDraft();

            MapDTOAirports(flightDraft, flightSpec);
            MapAircraftState(flightDraft, flightSpec);
            MapDTORoutes(flightDraft, flightSpec);
            MapDTOFlightLevels(flightDraft, flightSpec);

            // Only tail number and name are stored; ConvertToFlightSpec later looks the aircraft
            // up again by AircraftName.
            if(flightSpec.Aircraft != null)
            {
                flightDraft.Aircraft = new EDTOAircraft()
                {
                    AircraftTailNumber = flightSpec.Aircraft.TailNumber,
                    AircraftName = flightSpec.Aircraft.Name
                };
                // Only kilogram, pound and tonne units are mapped; any other unit type leaves
                // AircraftWeightUnit at its default.
                if (flightSpec.Aircraft.Type.WeightUnit is Kilogram)
                {
                    flightDraft.Aircraft.AircraftWeightUnit = WeightUnit.Kilogram;
                }
                else if (flightSpec.Aircraft.Type.WeightUnit is Pound)
                {
                    flightDraft.Aircraft.AircraftWeightUnit = WeightUnit.Pounds;
                }
                else if (flightSpec.Aircraft.Type.WeightUnit is Tonne)
                {
                    flightDraft.Aircraft.AircraftWeightUnit = WeightUnit.Tonnes;
                }
            }

            flightDraft.DepartureTime = flightSpec.DepartureTime;
            flightDraft.FLTNumber = flightSpec.FLTNumber;
            flightDraft.ShouldCarryMaxCargo = flightSpec.ShouldCarryMaxCargo;

            flightDraft.UseETOPS = flightSpec.IsExOPSFlight;
            // Identifiers are appended with no separator, starting from a null string (C# treats
            // null as empty in concatenation). Two airports with identifiers ABCD and WXYZ give
            // ABCDWXYZ, which ConvertToFlightSpec splits back into 4-character codes.
            if (flightSpec.IsExOPSFlight && flightSpec.ExOPSAirportList != null) {
                flightSpec.ExOPSAirportList.ForEach(a => flightDraft.EtopsAlternates += a.Identifier);
                flightDraft.EtopsCircleList = ToDTOETOPSCircleList(flightSpec);
            }

            flightDraft.AllowCargoOffload = flightSpec.AllowCargoOffLoad;

            // The enum name is stored as text and parsed back by ToATCTypeOfFlight.
            flightDraft.TypeOfFlightEnum = flightSpec.ATCTypeOfFlight.Type.ToString();

            flightDraft.NumberOfAircrafts = flightSpec.NumberOfAircrafts;

            flightDraft.IncludeEETInATCRemarks = flightSpec.IncludeEETInATCRemarks;

            // Item 18 is flattened to its string form, which SetATCItem18Code appends back in
            // full.
            flightDraft.ATCItem18Code = flightSpec.ATCItem18.ToString();

            flightDraft.SelectedWindTypeValue = flightSpec.SelectedWindTypeValue;
            flightDraft.SelectedWindType = ToDTOWindType(flightSpec.SelectedWindType);

            flightDraft.Fuel = ToDTOFuel(flightSpec);

            flightDraft.AutoManual = flightSpec.AutoManual;

            flightDraft.ATCCallsign = flightSpec.ATCCallsign;

            // Account ICAO and user name are the two values TryGetAssociatedUser matches on.
            // AccountName must also be non-null there, so it is written here too.
            flightDraft.User = new EDTOUser()
            {
                Account = new EDTOAccount()
                {
                    AccountICAO = flightSpec.User.CurrentAccount.ICAO_ID,
                    AccountName = flightSpec.User.CurrentAccount.Name
                },
                UserName = flightSpec.User.UserName.UserName
            };

            // The dispatcher gets an empty CrewTypeEnumString, since no crew role is recorded for
            // it.
            if(flightSpec.Dispatcher != null)
            {
                var crewMember = flightSpec.Dispatcher;
                var crewMemberDTO = new EDTOCrewMember
                {
                    CrewMemberID = crewMember.CrewMemberID,
                    CrewTypeEnumString = string.Empty,
                    Fullname = crewMember.FullName,
                    GSMNumber = crewMember.GSMNumber,
                    IDNumber = crewMember.IDNumber,
                };

                flightDraft.Dispatcher = crewMemberDTO;
            }

            return flightDraft;
        }

        /// <summary>
        /// Copies only the fuel values that are present; absent masses stay null in the DTO. A null
        /// specification returns null.
        /// </summary>
        private static EDTOFuel ToDTOFuel(EFlightSpecification flightSpec)
        {
            if(flightSpec != null)
            {
                var fuel = new EDTOFuel();

                if (flightSpec.TaxiSpecification != null)
                {
                    if (flightSpec.TaxiSpecification.FuelIn != null)
                    {
                        fuel.TaxiInFuel = new EDTOWeight(flightSpec.TaxiSpecification.FuelIn);
                    }

                    if (flightSpec.TaxiSpecification.FuelOut != null)
                    {
                        fuel.TaxiOutFuel = new EDTOWeight(flightSpec.TaxiSpecification.FuelOut);
                    }
                }

                if (flightSpec.DestinationApproachFuel != null)
                {
                    fuel.DestinationApproachFuel = new EDTOWeight(flightSpec.DestinationApproachFuel);
                }

                if (flightSpec.AlternateApproachFuel != null)
                {
                    fuel.AlternateApproachFuel = new EDTOWeight(flightSpec.AlternateApproachFuel);
                }

                if (flightSpec.MininimumAlternateFuel != null)
                {
                    fuel.MinimumAlternateFuel = new EDTOWeight(flightSpec.MininimumAlternateFuel);
                }

                if (flightSpec.FuelPolicy != null)
                {
                    fuel.FuelPolicy = ToDTOFuelPolicy(flightSpec.FuelPolicy);
                }

                if (flightSpec.ContigencySpecification != null)
                {
                    fuel.EraRcfContingency = ToDTOContingency(flightSpec);
                }

                return fuel;
            }
            return null;
        }

        /// <summary>
        /// Stores the policy type as its enum name along with the optional masses. ToASFuelPolicy
        /// rebuilds a policy only when both MassValue and CompanyFuel are present.
        /// </summary>
        private static EDTOFuelPolicy ToDTOFuelPolicy(EFuelPolicy fuelPolicy)
        {
            if(fuelPolicy != null)
            {
                var dtoFuelPolicy = new EDTOFuelPolicy();
                dtoFuelPolicy.FuelPolicyEnumString = fuelPolicy.PolicyType.ToString();
                dtoFuelPolicy.MinimumGainLoss = fuelPolicy.MinimumGainLoss;

                if (fuelPolicy.Mass != null)
                {
                    dtoFuelPolicy.MassValue = new EDTOWeight(fuelPolicy.Mass);
                }

                if(fuelPolicy.CompanyFuel != null)
                {
                    dtoFuelPolicy.CompanyFuel = new EDTOWeight(fuelPolicy.CompanyFuel);
                }

                return dtoFuelPolicy;
            }
            return null;
        }

        /// <summary>
        /// ERA is checked before reduced contingency fuel, so a specification flagged as both is
        /// written as ERA. The RCF branch also stores its waypoint, both route strings and the
        /// second destination alternate.
        /// </summary>
        private static EDTOContingency ToDTOContingency(EFlightSpecification flightSpec)
        {
            if(flightSpec.ContigencySpecification != null)
            {
                if (flightSpec.IsERAFlight)
                {
                    // ERA and RCF contingencies are written with a percentage of 3 instead of the
                    // specification's own ContigencyPercentage.
                    var eraContingency = ToInitialDTOContigency<EDTOContingencyERA>(flightSpec, 3);
                    eraContingency.EraRcfAirport = flightSpec.ERAAirport.ToDTOAirport();
                    return eraContingency;
                } else if (flightSpec.IsReducedContingencyFuel)
                {
                    var rcfContingency = ToInitialDTOContigency<EDTOContingencyRCF>(flightSpec, 3);
                    rcfContingency.EraRcfAirport = flightSpec.RCFAirport.ToDTOAirport();
                    rcfContingency.RCFWaypoint = flightSpec.RCFWaypoint;
                    rcfContingency.RCFRoute = flightSpec.RCFRoute.ATCRoute;
                    rcfContingency.DestAltn2 = flightSpec.RCFAlternate.ToDTOAirport();
                    rcfContingency.RCFALTRoute = flightSpec.RCFALTRoute.ATCRoute;
                    return rcfContingency;
                } else
                {
                    // Plain contingencies keep the percentage held in the specification.
                    return ToInitialDTOContigency<EDTOContingency>(flightSpec, flightSpec.ContigencySpecification.ContigencyPercentage);
                }
            }
            return null;
        }

        /// <summary>
        /// Creates the requested contingency DTO subtype, sets the given percentage and copies the
        /// shared contingency fields. With no ContigencySpecification, only the percentage is set.
        /// </summary>
        private static T ToInitialDTOContigency<T>(EFlightSpecification flightSpec, int contigencyPct) where T : EDTOContingency, new()
        {
            T contigency = new T();

            contigency.ContigencyPercentage = contigencyPct;

            if (flightSpec.ContigencySpecification != null)
            {
                contigency.IncludeContigencencyToAlternates = flightSpec.ContigencySpecification.IncludeContigencencyToAlternates;
                contigency.ContingencyFuelIsFixed = flightSpec.ContigencySpecification.ContingencyFuelIsFixed;
                contigency.IncludeContigencyFuelInEndurance = flightSpec.ContigencySpecification.IncludeContigencyFuelInEndurance;
                contigency.MinimumContingencyFuel = new EDTOWeight(flightSpec.ContigencySpecification.MinimumContingencyFuel);
                contigency.ContigencyMinutes = flightSpec.ContigencySpecification.ContigencyMinutes;
                contigency.ContingencyMinutesIsLesser = flightSpec.ContigencySpecification.ContingencyMinutesIsLesser;
            }

            return contigency;
        }

        /// <summary>
        /// Stores the runtime class name of the wind type; ToASWindType later finds the type by
        /// that name in WindType's namespace and assembly.
        /// </summary>
        private static EDTOWindType ToDTOWindType(IEWindType selectedWindType)
        {
            if(selectedWindType != null)
            {
                return new EDTOWindType()
                {
                    IsForecastedType = selectedWindType.IsForecastedType,
                    Name = selectedWindType.Name,
                    TypeId = selectedWindType.TypeId,
                    ClassName = selectedWindType.GetType().Name
                };
            }

            return null;
        }

        /// <summary>
        /// Returns null when there is no ETOPS airport list, and an empty list when the list has no
        /// entries. Otherwise each airport gets the custom circle (if any) and then one circle per
        /// structural entry. Example: two airports, a custom circle and three structural circles
        /// give 2 × (1 + 3) = 8 entries.
        /// </summary>
        private static EDTOETOPSCircleList ToDTOETOPSCircleList(EFlightSpecification flightSpec)
        {
            EDTOETOPSCircleList tempETOPSCircleList = null;
            if (flightSpec.ExOPSAirportList != null)
            {
                tempETOPSCircleList = new EDTOETOPSCircleList();

                if (flightSpec.ExOPSAirportList.Count > 0)
                {
                    foreach (IAirport airport in flightSpec.ExOPSAirportList)
                    {
                        string airportCode = airport.Identifier;

                        if (flightSpec.ETOPSCircleCustom != null)
                        {
                            // Distance is converted to nautical miles and truncated by the int
                            // cast, so 180.7 NM is stored as "180"; a null distance is stored as
                            // "0". Time is truncated to whole minutes, so 90.5 minutes becomes
                            // "90".
                            string flightDistance = flightSpec.ETOPSCircleCustom.FlightDistance == null ? 
                                "0" : ((int)flightSpec.ETOPSCircleCustom.FlightDistance.In(new NauticalMile())).ToString(CultureInfo.InvariantCulture);
                            string flightTimeInMin = ((int)flightSpec.ETOPSCircleCustom.FlightTime.TotalMinutes).ToString(CultureInfo.InvariantCulture);

                            EDTOETOPSCircle circle = new EDTOETOPSCircle { AirportICAOCode = airportCode, TypeOfCircle = flightSpec.ETOPSCircleCustom.TypeOfCircle.ToString(),
                                FlightDistance = flightDistance, FlightTime = flightTimeInMin, ShowOnCB = flightSpec.ETOPSCircleCustom.ShowOnCB, ShowOnMap = flightSpec.ETOPSCircleCustom.ShowOnMap };
                            // Custom circles are serialized too, allowing more circles than the ones defined by the aircraft data
                            tempETOPSCircleList.ETOPSCircles.Add(circle);
                        }

                        // Structural circles come from the aircraft certificates set in
                        // SetETOPSCircleList; null entries are skipped.
                        if (flightSpec.ETOPSCirclesStructual != null)
                        {
                            if (flightSpec.ETOPSCirclesStructual.Count > 0)
                            {
                                foreach (int key in flightSpec.ETOPSCirclesStructual.Keys)
                                {
                                    IEETOPSCircle circleStructual = flightSpec.ETOPSCirclesStructual[key];

                                    if (circleStructual != null)
                                    {
                                        string flightDistance = circleStructual.FlightDistance == null ? 
                                            "0" : ((int)circleStructual.FlightDistance.In(new NauticalMile())).ToString(CultureInfo.InvariantCulture);
                                        string flightTimeInMin = ((int)circleStructual.FlightTime.TotalMinutes).ToString(CultureInfo.InvariantCulture);

                                        EDTOETOPSCircle circle = new EDTOETOPSCircle
                                        {
                                            AirportICAOCode = airportCode,
                                            TypeOfCircle = circleStructual.TypeOfCircle.ToString(),
                                            FlightDistance = flightDistance,
                                            FlightTime = flightTimeInMin,
                                            ShowOnCB = circleStructual.ShowOnCB,
                                            ShowOnMap = circleStructual.ShowOnMap
                                        };
                                        tempETOPSCircleList.ETOPSCircles.Add(circle);
                                    }
                                }
                            }
                        }
                    }
                }

            }

            return tempETOPSCircleList;
        }

        /// <summary>
        /// Copies the four flight levels unchanged; ConvertToFlightSpec applies them back as
        /// user-sourced levels.
        /// </summary>
        private static void MapDTOFlightLevels(DTOFlightDraft flightDraft, EFlightSpecification flightSpec)
        {
            flightDraft.Flightlevel = flightSpec.Flightlevel;
            flightDraft.FlightlevelAlt1 = flightSpec.FlightlevelAlt1;
            flightDraft.FlightlevelAlt2 = flightSpec.FlightlevelAlt2;
            flightDraft.FlightlevelDAlt = flightSpec.FlightlevelDAlt;
        }

        /// <summary>
        /// Each route maps independently, and a missing route becomes null in the DTO.
        /// </summary>
        private static void MapDTORoutes(DTOFlightDraft flightDraft, EFlightSpecification flightSpec)
        {
            flightDraft.FlightRoute = ToDTORoute(flightSpec.FlightRoute);
            flightDraft.ALT1Route = ToDTORoute(flightSpec.ALT1Route);
            flightDraft.ALT2Route = ToDTORoute(flightSpec.ALT2Route);
            flightDraft.DALTRoute = ToDTORoute(flightSpec.DALTRoute);
        }

        /// <summary>
        /// The ATC route text is formatted by the route's own flight rules before being stored. A
        /// missing route source is written as "N/A", and distance is copied only when one is set.
        /// </summary>
        private static EDTORoute ToDTORoute(EFlightRoute route)
        {
            if(route != null)
            {
                var dtoRoute = new EDTORoute();
                dtoRoute.ATCRoute = route.FlightRules.FormatATCRoute(route.ATCRoute);
                dtoRoute.FMSId = route.FMSId;
                dtoRoute.FlightLevel = route.FlightLevel;
                dtoRoute.SourceName = route.RouteSource == null ? "N/A" : route.RouteSource.ShortName;
                dtoRoute.SourceDescription = route.RouteSource == null ? "N/A" : route.RouteSource.Description;
                if(route.RouteDistance != null)
                {
                    dtoRoute.Distance = route.RouteDistance.BaseValue;
                }

                if(route.ValidationState != null)
                {
                    EDTORouteValidationState validationState = new EDTORouteValidationState()
                    {
                        IsNAVValid = route.ValidationState.IsNAVValid,
                        IsRegionValid = route.ValidationState.IsRegionValid,
                        CFMUValidationMessage = route.ValidationState.CFMUValidationMessage,
                        NavValidationMessage = route.ValidationState.NavValidationMessage
                    };

                    dtoRoute.ValidationState = validationState;
                }

                return dtoRoute;
            }
            return null;
        }

        /// <summary>
        /// Flattens the aircraft state: cargo, climb and descend profile ids, configuration id,
        /// cruise profile, pax and crew. It then derives CMD and COP from the first members of the
        /// PIC and FO crew sections. Nothing is written when the state is not an EAircraftState.
        /// </summary>
        private static void MapAircraftState(DTOFlightDraft flightDraft, EFlightSpecification flightSpec)
        {
            EAircraftState aircraftState = flightSpec.AircraftState as EAircraftState;

            if (aircraftState != null)
            {
                // Cargo
                flightDraft.CargoCompartmentList = ToDTOCargoCompartmentList(aircraftState.Structure.CargoCompartmentList as ECargoCompartmentList);

                // Climb
                flightDraft.ClimbProfileId = aircraftState.CurrentClimbProfile.Id;

                // Descend
                flightDraft.DescendProfileId = aircraftState.CurrentDescendProfile.Id;

                // Cruise
                if (aircraftState.CurrentConfiguration != null)
                {
                    flightDraft.MassAndBalanceConfigurationId = aircraftState.CurrentConfiguration.Id;
                }

                if(aircraftState.CurrentCruiseProfile != null)
                {
                    var dtoCruiseProfile = new EDTOCruiseProfile();
                    // Concrete cruise profiles store only their Id and a type tag. Any other
                    // profile is treated as an interpolated profile, and its index plus lower and
                    // higher profile ids are stored so SetCruiseProfile can rebuild it.
                    if (aircraftState.CurrentCruiseProfile is EAircraftCruiseProfile)
                    {
                        dtoCruiseProfile.Id = aircraftState.CurrentCruiseProfile.Id;
                        if (aircraftState.CurrentCruiseProfile is EAircraftMachIndexedCruiseProfile)
                        {
                            dtoCruiseProfile.ProfileType = CruiseProfileType.MachIndexed;
                        }
                        else if (aircraftState.CurrentCruiseProfile is EAircraftCostIndexedCruiseProfile)
                        {
                            dtoCruiseProfile.ProfileType = CruiseProfileType.CostIndexed;
                        }
                        else if (aircraftState.CurrentCruiseProfile is EAircraftNonIndexedCruiseProfile)
                        {
                            dtoCruiseProfile.ProfileType = CruiseProfileType.NonIndexed;
                        }
                    } else
                    {
                        // These values feed the EInterpolatedMachProfile or
                        // EInterpolatedCostIndexProfile constructors in SetCruiseProfile.
                        dtoCruiseProfile.Index = aircraftState.CurrentCruiseProfile.Index;
                        dtoCruiseProfile.LowerProfileId = (aircraftState.CurrentCruiseProfile as EInterpolatedCruiseProfile).LowerProfile.Id;
                        dtoCruiseProfile.HigherProfileId = (aircraftState.CurrentCruiseProfile as EInterpolatedCruiseProfile).HigherProfile.Id;
                        if (aircraftState.CurrentCruiseProfile is EInterpolatedMachProfile)
                        {
                            dtoCruiseProfile.ProfileType = CruiseProfileType.MachInterpolated;
                        }
                        else
                        {
                            dtoCruiseProfile.ProfileType = CruiseProfileType.CostInterpolated;
                        }
                    }

                    dtoCruiseProfile.Name = aircraftState.CurrentCruiseProfile.Name;

                    flightDraft.CruiseProfile = dtoCruiseProfile;
                }

                // Pax
                flightDraft.PaxCompartmentList = ToDTOPaxLoadSpec(aircraftState.Structure.PaxCompartmentList as EPaxCompartmentList);

                // Crew
                flightDraft.Crew = ToDTOCrewCompartmentList(aircraftState.Structure.CrewCompartmentList as ECrewCompartmentList);
                // Section identifiers "PIC" and "FO" select the sections; when either section is
                // absent or empty, the corresponding CMD or COP becomes an empty string.
                var picCrewMember = GetCrewMember(flightDraft, "PIC");
                var foCrewMember = GetCrewMember(flightDraft, "FO");

                flightDraft.CMD = picCrewMember != null ? picCrewMember.CrewMemberID : string.Empty;
                flightDraft.COP = foCrewMember != null ? foCrewMember.CrewMemberID : string.Empty;
            }
        }

        /// <summary>
        /// Returns the first member of the first section whose identifier matches, or null when
        /// there is no crew, no such section or no member in it.
        /// </summary>
        private static EDTOCrewMember GetCrewMember(DTOFlightDraft flightDraft, string crewSectionId)
        {
            if (flightDraft.Crew != null && flightDraft.Crew.SectionLoads.Count > 0)
            {
                EDTOCrewSectionLoad cockpitCrewSect = flightDraft.Crew.SectionLoads.FirstOrDefault(e => e.SectionIdentifier == crewSectionId);
                if (cockpitCrewSect != null)
                {
                    EDTOCrewMember crewMember = cockpitCrewSect.CrewMembers.FirstOrDefault();
                    if (crewMember != null)
                    {
                        return crewMember;
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Sections without a specification get Id -1 and an empty identifier. Entries with no
        /// assigned crew member are skipped, and sections left empty are dropped. When no section
        /// remains, null is returned instead of an empty list.
        /// </summary>
        private static EDTOCrewCompartmentList ToDTOCrewCompartmentList(ECrewCompartmentList crewCompartmentList)
        {
            if(crewCompartmentList != null)
            {
                EDTOCrewCompartmentList dtoCrewCompartmentList = new EDTOCrewCompartmentList();
                foreach (ECrewCompartment crewcompartment in crewCompartmentList)
                {
                    EDTOCrewSectionLoad sectionLoad = new EDTOCrewSectionLoad();

                    if(crewcompartment.Specification != null)
                    {
                        sectionLoad.SectionIdentifier = crewcompartment.Specification.Identifier;
                        sectionLoad.Id = crewcompartment.Specification.Id;
                    } else
                    {
                        sectionLoad.Id = -1;
                        sectionLoad.SectionIdentifier = string.Empty;
                    }

                    foreach (IECrew crew in crewcompartment.Crew)
                    {
                        if (crew.CrewMember != null)
                        {
                            var dtoCrewMember = new EDTOCrewMember
                            {
                                CrewMemberID = crew.CrewMember.CrewMemberID,
                                Fullname = crew.CrewMember.FullName,
                                GSMNumber = crew.CrewMember.GSMNumber,
                                IDNumber = crew.CrewMember.IDNumber,
                                CrewTypeEnumString = crew.CrewRole != null ? crew.CrewRole.Type.ToString() : string.Empty
                            };

                            sectionLoad.CrewMembers.Add(dtoCrewMember);
                        }
                    }
                    if (sectionLoad.CrewMembers.Count > 0)
                    {
                        dtoCrewCompartmentList.SectionLoads.Add(sectionLoad);
                    }
                }

                if(dtoCrewCompartmentList.SectionLoads.Count > 0)
                {
                    return dtoCrewCompartmentList;
                }
            }

            return null;
        }

        /// <summary>
        /// Every compartment is included even with zero passengers. A standard load records males,
        /// females, children and infants and sets IsStandardPaxLoad; any other load is read as an
        /// EAdultPaxLoad.
        /// </summary>
        private static EDTOPaxCompartmentList ToDTOPaxLoadSpec(EPaxCompartmentList paxCompartmentList)
        {
            if(paxCompartmentList != null)
            {
                var dtoPaxCompartmentList = new EDTOPaxCompartmentList();
                dtoPaxCompartmentList.EnableAutoLuggage = paxCompartmentList.StandardLuggageEnabled;
                foreach (EPaxCompartment paxLoadSect in paxCompartmentList)
                {
                    EDTOPaxSectionLoad secToAdd = new EDTOPaxSectionLoad();

                    if (paxLoadSect.Specification != null)
                    {
                        secToAdd.SectionIdentifier = paxLoadSect.Specification.Identifier;
                        secToAdd.Id = paxLoadSect.Specification.Id;
                    } else
                    {
                        secToAdd.Id = -1;
                        secToAdd.SectionIdentifier = string.Empty;
                    }

                    EDTOPaxLoad paxLoad = new EDTOPaxLoad();
                    if (paxLoadSect.PaxLoad is EStandardPaxLoad)
                    {
                        paxLoad.NumberOfChildren = paxLoadSect.PaxLoad.NumberOf(PaxTypes.Child);
                        paxLoad.NumberOfFemales = paxLoadSect.PaxLoad.NumberOf(PaxTypes.Female);
                        paxLoad.NumberOfInfants = paxLoadSect.PaxLoad.NumberOf(PaxTypes.Infant);
                        paxLoad.NumberOfMales = paxLoadSect.PaxLoad.NumberOf(PaxTypes.Male);
                        paxLoad.IsStandardPaxLoad = true;
                    }
                    else
                    {
                        // The adult count is carried in NumberOfMales with IsStandardPaxLoad left
                        // false; SetPaxCompartmentList reads adult loads back from TotalPaxLoad.
                        paxLoad.NumberOfMales = (paxLoadSect.PaxLoad as EAdultPaxLoad).AdultPax;
                    }
                    secToAdd.PaxLoad = paxLoad;
                    dtoPaxCompartmentList.SectionLoads.Add(secToAdd);
                }

                dtoPaxCompartmentList.TotalNumberOfPax = paxCompartmentList.TotalNumberOfPax();

                return dtoPaxCompartmentList;
            }

            return null;
        }

        /// <summary>
        /// Every compartment's cargo weight is stored, including zero. A missing specification
        /// gives Id -1, which is non-zero, so SetCargoCompartmentList later looks such a section up
        /// by Id, not by name.
        /// </summary>
        private static EDTOCargoCompartmentList ToDTOCargoCompartmentList(ECargoCompartmentList cargoCompartmentList)
        {
            if(cargoCompartmentList != null)
            {
                EDTOCargoCompartmentList dtoCargoCompartmentList = new EDTOCargoCompartmentList();
                foreach (ECargoCompartment cargoSection in cargoCompartmentList)
                {
                    EDTOCargoSectionLoad newSectionLoad = new EDTOCargoSectionLoad();
                    if(cargoSection.Specification != null)
                    {
                        newSectionLoad.SectionIdentifier = cargoSection.Specification.Identifier;
                        newSectionLoad.Id = cargoSection.Specification.Id;
                    } else
                    {
                        newSectionLoad.SectionIdentifier = string.Empty;
                        newSectionLoad.Id = -1;
                    }

                    newSectionLoad.CargoLoad = new EDTOWeight(cargoSection.CargoWeight);
                    dtoCargoCompartmentList.SectionLoads.Add(newSectionLoad);
                }

                // The total is taken from TotalCargoLuggageWeight on the list, not summed from the
                // section loads written above.
                dtoCargoCompartmentList.TotalCargoWeight = new EDTOWeight(cargoCompartmentList.TotalCargoLuggageWeight());

                return dtoCargoCompartmentList;
            }

            return null;
        }

        /// <summary>
        /// Alternates are copied as they are. Departure and destination are replaced by a
        /// user-defined "ZZZZ" airport when the specification asks for that designator.
        /// </summary>
        private static void MapDTOAirports(DTOFlightDraft dtoFlightSpec, EFlightSpecification flightSpec)
        {
            if (flightSpec.ShouldZZZZBeUsedAsDepartureAirportDesignator && flightSpec.DepartureAirport != null)
            {
                // The substitute keeps the real airport's position and FIR. When the airport has
                // no position, (0, 0) is used.
                var position = flightSpec.DepartureAirport.Position ?? new SelnoTix.Utility.ASGeometry.Coordinates.ASSphereCoord2D(0, 0);
                var airport = new EUserAirport(new EPoint(-1, position.Latitude, position.Longitude, flightSpec.DepartureAirport.FIR, flightSpec.DepartureAirport.FIR, "ZZZZ", "", "", "", "USER DEFINED"), false, "", AirportTypeEnum.AIRPORT, "0", false, "");
                dtoFlightSpec.DepartureAirport = airport.ToDTOAirport();
            } else if (flightSpec.DepartureAirport != null)
            {
                dtoFlightSpec.DepartureAirport = flightSpec.DepartureAirport.ToDTOAirport();
            }

            if (flightSpec.ShouldZZZZBeUsedAsDestinationAirportDesignator && flightSpec.DestinationAirport != null)
            {
                var position = flightSpec.DestinationAirport.Position ?? new SelnoTix.Utility.ASGeometry.Coordinates.ASSphereCoord2D(0, 0);
                var airport = new EUserAirport(new EPoint(-1, position.Latitude, position.Longitude, flightSpec.DestinationAirport.FIR, flightSpec.DestinationAirport.FIR, "ZZZZ", "", "", "", "USER DEFINED"), false, "", AirportTypeEnum.AIRPORT, "0", false, "");
                dtoFlightSpec.DestinationAirport = airport.ToDTOAirport();
            } else if(flightSpec.DestinationAirport != null)
            {
                dtoFlightSpec.DestinationAirport = flightSpec.DestinationAirport.ToDTOAirport();
            }

            if (flightSpec.DALT != null)
            {
                dtoFlightSpec.DALT = flightSpec.DALT.ToDTOAirport();
            }

            if (flightSpec.ALT1 != null)
            {
                dtoFlightSpec.ALT1 = flightSpec.ALT1.ToDTOAirport();
            }

            if (flightSpec.ALT2 != null)
            {
                dtoFlightSpec.ALT2 = flightSpec.ALT2.ToDTOAirport();
            }
        }

        /// <summary>
        /// Matches an installed user by account ICAO and user name. Any exception during the lookup
        /// is swallowed and reported as false.
        /// </summary>
        private static Boolean TryGetAssociatedUser(EDTOUser dtoUser, out IUser user)
        {
            try
            {
                // AccountName is required to be present even though it takes no part in the match
                // below.
                if (dtoUser == null || dtoUser.UserName == null || dtoUser.Account == null || dtoUser.Account.AccountName == null)
                {
                    user = null;
                    return false;
                }

                var installedUsers = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetAllInstalledUsers();
                if (installedUsers != null && installedUsers.Count > 0)
                {
                    // SingleOrDefault throws when more than one installed user matches. The catch
                    // turns that into false, so ConvertToFlightSpec falls back to its default
                    // user.
                    user = installedUsers.SingleOrDefault(e => e.CurrentAccount.ICAO_ID == dtoUser.Account.AccountICAO &&
                                                               e.UserName.UserName == dtoUser.UserName);
                    if (user != null)
                    {
                        return true;
                    }
                }

                user = null;
                return false;
            } catch(Exception)
            {
                user = null;
                return false;
            }
        }

        /// <summary>
        /// Lookup precedence: a non-blank IATA code wins, then a non-blank ICAO identifier, then a
        /// non-blank name. Example: IATA blank and Identifier set uses GetAirportByICAO. Only the
        /// first non-blank field is tried, so an IATA miss does not fall through to the identifier.
        /// </summary>
        private static IAirport GetAirport(EDTOAirport dtoAirport, IAirportManager airportManager)
        {
            if (dtoAirport != null)
            {
                if (!string.IsNullOrWhiteSpace(dtoAirport.IATACode))
                {
                    return airportManager.GetAirportByIATA(dtoAirport.IATACode);
                }
                else if (!string.IsNullOrWhiteSpace(dtoAirport.Identifier))
                {
                    return airportManager.GetAirportByICAO(dtoAirport.Identifier);
                }
                else if (!string.IsNullOrWhiteSpace(dtoAirport.Name))
                {
                    return airportManager.GetAirportByName(dtoAirport.Name);
                }
            }

            return null;
        }

        /// <summary>
        /// Returns null unless both airports are present. The route controller is created per call
        /// for the user, time and airport pair. After the route is built, level, distance, source
        /// and any stored validation state are copied from the DTO onto it.
        /// </summary>
        private static EFlightRoute CreateFlightRoute(IUser user, EDTORoute dtoRoute, EDTOATCFlightRules flightRules, IAirport depAirport, IAirport destAirport, DateTime departureTime, IESIDSTARCalculationSpecification sidStarCalculationSpecification)
        {
            if (depAirport != null && destAirport != null)
            {
                EFlightRoute flightRoute = null;

                bool shouldOverrideValidation = false;
 
                var routeController = FlightRouteControllerFactoryLocator.ControllerFactory.CreateFlightRouteController(user, departureTime, depAirport, destAirport);

                // A route without an FMS id is treated as custom and built from the ATC text. With
                // an FMS id it is built as a company route using the SID/STAR specification, and
                // the id is copied onto the result.
                if (string.IsNullOrEmpty(dtoRoute.FMSId))
                {
                    var ATCRoute = routeController.CreateFlightRoute(GetFlightRules(flightRules), dtoRoute.ATCRoute);
                    flightRoute = routeController.CreateCustomFlightRoute(ATCRoute, dtoRoute.ATCRoute, shouldOverrideValidation);
                } else
                {
                    var ATCRoute = routeController.CreateCompanyFlightRoute(GetFlightRules(flightRules), dtoRoute.ATCRoute, shouldOverrideValidation, sidStarCalculationSpecification);
                    ATCRoute.FMSId = dtoRoute.FMSId;
                    flightRoute = ATCRoute;
                }

                if (flightRoute != null)
                {
                    flightRoute.FlightLevel = dtoRoute.FlightLevel;
                    // The DTO distance is read as nautical miles.
                    flightRoute.RouteDistance = ASLength.Create<NauticalMile>(dtoRoute.Distance);
                    flightRoute.RouteSource = ERouteSource.GetRouteSource(dtoRoute.SourceName);

                    if (dtoRoute.ValidationState != null)
                    {
                        var validationState = new ERouteValidationState(dtoRoute.ValidationState.IsNAVValid, dtoRoute.ValidationState.IsRegionValid, dtoRoute.ValidationState.NavValidationMessage, dtoRoute.ValidationState.CFMUValidationMessage);
                        flightRoute.ValidationState = validationState;
                    }
                }
                ASLog logger = ASLogManager.Instance.GetLogger(typeof(DTOFlightDraftConverter));
                logger.Info("Creating flight route: " + flightRoute?.ATCRoute);

                return flightRoute;
            }

            return null;
        }

        /// <summary>
        /// Builds an RCF route between the two airports from the route text and RCF waypoint. It
        /// sets the given level and the "Custom" route source, and returns null when either airport
        /// is missing. The SID/STAR specification parameter is not used in the body.
        /// </summary>
        internal static ERCFRoute CreateRCFRoute(IUser user, string rcfRoute, string rcfWaypoint, EDTOATCFlightRules flightRules, IAirport depAirport, IAirport destAirport, int flightLevel, DateTime departureTime, IESIDSTARCalculationSpecification sidStarCalculationSpecification)
        {
            if (depAirport != null && destAirport != null)
            {
                var routeController = FlightRouteControllerFactoryLocator.ControllerFactory.CreateFlightRouteController(user, departureTime, depAirport, destAirport);

                var flightRoute = routeController.CreateRCFRoute(GetFlightRules(flightRules), rcfRoute, rcfWaypoint);

                if (flightRoute != null)
                {
                    flightRoute.FlightLevel = flightLevel;
                    flightRoute.RouteSource = ERouteSource.GetRouteSource("Custom");
                }
                ASLog logger = ASLogManager.Instance.GetLogger(typeof(DTOFlightDraftConverter));
                logger.Info("Creating flight route: " + flightRoute?.ATCRoute);

                return flightRoute;
            }

            return null;
        }

        /// <summary>
        /// IFR and any unlisted value both yield instrument flight rules.
        /// </summary>
        private static IEFlightRules GetFlightRules(EDTOATCFlightRules flightRules)
        {
            switch (flightRules)
            {
                case EDTOATCFlightRules.VFR:
                    return new EVisualFlightRules();
                case EDTOATCFlightRules.VFRThenIFR:
                    return new VFRThenIFRFlightRule();
                case EDTOATCFlightRules.IFRThenVFR:
                    return new IFRThenVFRFlightRule();
                case EDTOATCFlightRules.IFR:
                default:
                    return new EInstrumentalFlightRules();
            }
        }

        /// <summary>
        /// Rebuilds the wind type by reflection from the class name written by ToDTOWindType. The
        /// name is resolved as WindType's namespace plus ClassName in WindType's assembly and
        /// constructed with its parameterless constructor. A null DTO or blank class name returns
        /// null.
        /// </summary>
        private static IEWindType ToASWindType(EDTOWindType dtoWindType)
        {
            if (dtoWindType != null && !string.IsNullOrWhiteSpace(dtoWindType.ClassName))
            {
                var assembly = typeof(WindType).Assembly;
                var windTypeNamespace = typeof(WindType).Namespace;

                var type = assembly.GetType($"{windTypeNamespace}.{dtoWindType.ClassName}");
                var obj = type.GetConstructor(Type.EmptyTypes).Invoke(null);
                return (obj as IEWindType);
            }
            return null;
        }

        /// <summary>
        /// Applies configuration, climb, descend and cruise profiles to the aircraft state. It
        /// requires both AircraftState and AircraftType to be present.
        /// </summary>
        private static void SetConfigurations(DTOFlightDraft flightDraft, EFlightSpecification flightSpec)
        {
            if (flightSpec.AircraftState != null && flightSpec.AircraftType != null)
            {
                var aircraftState = flightSpec.AircraftState as EAircraftState;
                var aircraftType = flightSpec.AircraftType as EAircraftType;

                // The stored configuration id is looked up in the type's list; an id that matches
                // nothing falls back to the first configuration. A null id or an empty list leaves
                // the current configuration untouched.
                if (flightDraft.MassAndBalanceConfigurationId != null && aircraftType.ConfigurationList.Count() > 0)
                {
                    var config = aircraftType.ConfigurationList.SingleOrDefault(e => e.Id == flightDraft.MassAndBalanceConfigurationId);
                    aircraftState.CurrentConfiguration = config ?? aircraftType.ConfigurationList[0];
                }

                var logger = SelnoTix.Utility.ASErrorHandling.ASLogManager.Instance.GetLogger(typeof(DTOFlightDraftConverter));
                logger.Info("Setting current config: " + aircraftState.CurrentConfiguration.Name);

                // Climb and descend ids are used as list indexes. Example: with three climb
                // profiles, id 2 selects the third one and id 3 is ignored, keeping the current
                // profile.
                if (flightDraft.ClimbProfileId < aircraftType.ClimbProfileList.Count())
                {
                    aircraftState.CurrentClimbProfile = aircraftType.ClimbProfileList[flightDraft.ClimbProfileId];
                    logger.Info("Setting current climb profile: " + aircraftState.CurrentClimbProfile.Name);
                }

                if (flightDraft.DescendProfileId < aircraftType.DescendProfileList.Count())
                {
                    aircraftState.CurrentDescendProfile = aircraftType.DescendProfileList[flightDraft.DescendProfileId];
                    logger.Info("Setting current descend profile: " + aircraftState.CurrentDescendProfile.Name);
                }

                SetCruiseProfile(flightDraft.CruiseProfile, aircraftState);
            }
        }

        /// <summary>
        /// Requires a DTO, a state, its aircraft and the aircraft type. The resulting profile,
        /// possibly null, replaces the state's current cruise profile.
        /// </summary>
        private static void SetCruiseProfile(EDTOCruiseProfile dtoCruiseProfile, EAircraftState acState)
        {
            if(dtoCruiseProfile != null && acState != null && acState.Aircraft != null && acState.Aircraft.Type != null)
            {
                var acType = acState.Aircraft.Type as EAircraftType;
                IEAircraftCruiseProfile cruiseProfile = null;

                // Interpolated profiles are rebuilt from their lower and higher profiles at the
                // stored index. When either profile id is not found, the type's first cruise
                // profile is used instead.
                if(dtoCruiseProfile.ProfileType == CruiseProfileType.CostInterpolated || dtoCruiseProfile.ProfileType == CruiseProfileType.MachInterpolated)
                {
                    if (acType.CruiseProfileList.Count() > 0)
                    {
                        var higherProfile = acType.CruiseProfileList.SingleOrDefault(c => c.Id == dtoCruiseProfile.HigherProfileId);
                        var lowerProfile = acType.CruiseProfileList.SingleOrDefault(c => c.Id == dtoCruiseProfile.LowerProfileId);

                        if (higherProfile != null && lowerProfile != null)
                        {
                            if (dtoCruiseProfile.ProfileType == CruiseProfileType.MachInterpolated)
                            {
                                cruiseProfile = new EInterpolatedMachProfile(lowerProfile, higherProfile, dtoCruiseProfile.Index);
                            }
                            else
                            {
                                cruiseProfile = new EInterpolatedCostIndexProfile(lowerProfile, higherProfile, dtoCruiseProfile.Index);
                            }
                        }
                        else
                        {
                            cruiseProfile = acType.CruiseProfileList[0];
                        }
                    }
                } else
                {
                    // Non-interpolated profiles are found by Id, falling back to the first
                    // profile. With an empty profile list, cruiseProfile stays null.
                    if (acType.CruiseProfileList.Count() > 0)
                    {
                        var profile = acType.CruiseProfileList.SingleOrDefault(c => c.Id == dtoCruiseProfile.Id);
                        cruiseProfile = profile ?? acType.CruiseProfileList[0];
                    }
                }

                acState.CurrentCruiseProfile = cruiseProfile;
                var logger = SelnoTix.Utility.ASErrorHandling.ASLogManager.Instance.GetLogger(typeof(DTOFlightDraftConverter));
                logger.Info("Setting cruise profile: " + acState.CurrentCruiseProfile.Name);
            }
        }

        /// <summary>
        /// Does nothing without fuel data. Taxi fuel, fuel policy, approach and minimum alternate
        /// fuel, and contingency settings are applied in turn. The RCF branch also resolves
        /// airports and builds the RCF routes.
        /// </summary>
        private static void SetFuelData(DTOFlightDraft flightDraft, EFlightSpecification flightSpec, IAirportManager airportManager)
        {
            if(flightDraft.Fuel != null)
            {
                var logger = SelnoTix.Utility.ASErrorHandling.ASLogManager.Instance.GetLogger(typeof(DTOFlightDraftConverter));
                logger.Info("Setting fuel data.");
                if (flightDraft.Fuel.TaxiOutFuel != null)
                {
                    // The taxi specification is created on first need with the specification's
                    // transaction controller; either taxi branch may create it, and the other
                    // reuses it.
                    if (flightSpec.TaxiSpecification == null)
                    {
                        flightSpec.TaxiSpecification = new ETaxiSpecification() { TransactionController = flightSpec.TransactionController };
                    }
                    flightSpec.TaxiSpecification.FuelOut = flightDraft.Fuel.TaxiOutFuel.ToASMass();
                }

                if (flightDraft.Fuel.TaxiInFuel != null)
                {
                    if (flightSpec.TaxiSpecification == null)
                    {
                        flightSpec.TaxiSpecification = new ETaxiSpecification() { TransactionController = flightSpec.TransactionController };
                    }
                    flightSpec.TaxiSpecification.FuelIn = flightDraft.Fuel.TaxiInFuel.ToASMass();
                }

                // FuelPolicy is always replaced, becoming null when the draft has no policy or
                // ToASFuelPolicy rejects it.
                flightSpec.FuelPolicy = ToASFuelPolicy(flightDraft.Fuel.FuelPolicy);

                if (flightDraft.Fuel.DestinationApproachFuel != null)
                {
                    flightSpec.DestinationApproachFuel = flightDraft.Fuel.DestinationApproachFuel.ToASMass();
                }

                if (flightDraft.Fuel.AlternateApproachFuel != null)
                {
                    flightSpec.AlternateApproachFuel = flightDraft.Fuel.AlternateApproachFuel.ToASMass();
                }

                if (flightDraft.Fuel.MinimumAlternateFuel != null)
                {
                    flightSpec.MininimumAlternateFuel = flightDraft.Fuel.MinimumAlternateFuel.ToASMass();
                }

                if (flightDraft.Fuel.EraRcfContingency != null)
                {
                    // The ERA and RCF subtypes are tested before the base EDTOContingency, because
                    // both derive from it and would also match the last test.
                    if (flightDraft.Fuel.EraRcfContingency is SelnoTix.Domain.ServiceInterfaces.Entity.EDTOContingencyERA)
                    {
                        flightSpec.ContigencySpecification = CreateInitialContingency<EContingencyFuelSpecification>(flightDraft);
                        flightSpec.ERAAirport = GetAirport(flightDraft.Fuel.EraRcfContingency.EraRcfAirport, airportManager);
                    }
                    else if (flightDraft.Fuel.EraRcfContingency is SelnoTix.Domain.ServiceInterfaces.Entity.EDTOContingencyRCF)
                    {
                        var rcfDto = flightDraft.Fuel.EraRcfContingency as EDTOContingencyRCF;
                        // RCF uses the DPP contingency specification and additionally carries the
                        // percentage toward the DPP alternate.
                        var contigencySpec = CreateInitialContingency<EDPPContigencyFuelSpecification>(flightDraft);
                        contigencySpec.ContigencyPercentageToDPPAlternate = rcfDto.ContigencyPercentageToDPPAlternate;
                        flightSpec.ContigencySpecification = contigencySpec;

                        flightSpec.RcfSettings = InitializeRCFSettings(flightDraft);
                        flightSpec.RCFAirport = GetAirport(rcfDto.EraRcfAirport, airportManager);
                        flightSpec.RCFWaypoint = rcfDto.RCFWaypoint;
                        var flightRules = flightDraft.ATCData == null ? EDTOATCFlightRules.IFR : flightDraft.ATCData.FlightRules;
                        // Both RCF routes start at the departure airport and use the main flight
                        // level and rules, so SetFlightLevel must already have run.
                        flightSpec.RCFRoute = DTOFlightDraftConverter.CreateRCFRoute(flightSpec.User, rcfDto.RCFRoute, rcfDto.RCFWaypoint, flightRules, flightSpec.DepartureAirport, flightSpec.RCFAirport, flightSpec.Flightlevel, flightSpec.DepartureTime, flightSpec.SIDSTARCalculationOptions);
                        flightSpec.RCFAlternate = GetAirport(rcfDto.DestAltn2, airportManager);
                        flightSpec.RCFALTRoute = DTOFlightDraftConverter.CreateRCFRoute(flightSpec.User, rcfDto.RCFALTRoute, rcfDto.RCFWaypoint, flightRules, flightSpec.DepartureAirport, flightSpec.RCFAlternate, flightSpec.Flightlevel, flightSpec.DepartureTime, flightSpec.SIDSTARCalculationOptions);
                        // This controller is created between the RCF airport and the RCF
                        // alternate, and its route replaces the RCFALTRoute assigned just above.
                        var routeController = FlightRouteControllerFactoryLocator.ControllerFactory.CreateFlightRouteController(flightSpec.User, flightSpec.DepartureTime, flightSpec.RCFAirport, flightSpec.RCFAlternate);
                        flightSpec.RCFALTRoute = routeController.CreateFlightRoute(GetFlightRules(flightRules), rcfDto.RCFALTRoute, flightSpec.SIDSTARCalculationOptions);
                    }
                    else if(flightDraft.Fuel.EraRcfContingency is SelnoTix.Domain.ServiceInterfaces.Entity.EDTOContingency)
                    {
                        flightSpec.ContigencySpecification = CreateInitialContingency<EContingencyFuelSpecification>(flightDraft);
                    }
                }

                // Runs after any ContigencySpecification is set, so the percentages sit next to
                // the specification chosen above.
                InitializeContingencyFuelSettings(flightSpec, flightDraft);
            }
        }

        /// <summary>
        /// Returns early when there is no contingency DTO. Otherwise it creates the settings object
        /// if needed and copies the three percentages and the ERA-required flag.
        /// </summary>
        private static void InitializeContingencyFuelSettings(EFlightSpecification flightSpec, DTOFlightDraft flightDraft)
        {
            if (flightSpec == null || flightDraft == null || flightDraft.Fuel?.EraRcfContingency == null)
            {
                return;
            }

            if (flightSpec.ContingencyFuelSettings == null)
            {
                flightSpec.ContingencyFuelSettings = new ContingencyFuelSettings();
            }

            flightSpec.ContingencyFuelSettings.ContingencyFuelDepDestPercentage = flightDraft.Fuel.EraRcfContingency.ContingencyFuelDepDestPercentage;
            flightSpec.ContingencyFuelSettings.ContingencyFuelDepDestIfERAEnabledPercentage = flightDraft.Fuel.EraRcfContingency.ContingencyFuelDepDestIfERAEnabledPercentage;
            flightSpec.ContingencyFuelSettings.ContingencyFuelDestAltPercentage = flightDraft.Fuel.EraRcfContingency.ContingencyFuelDestAltPercentage;
            flightSpec.ContingencyFuelSettings.IsERAAirportRequired = flightDraft.Fuel.EraRcfContingency.IsERAAirportRequired;
        }

        /// <summary>
        /// Copies the RCF percentages and flags from the draft's fuel block into a new settings
        /// object. A null draft returns null.
        /// </summary>
        private static RcfSettings InitializeRCFSettings(DTOFlightDraft flightDraft)
        {
            if (flightDraft == null)
            {
                return null;
            }

            RcfSettings settings = new RcfSettings();

            settings.RCFFuelDPDestPercentage = flightDraft.Fuel.RCFFuelDPDestPercentage;
            settings.RCFFuelDepDest2IfERAEnabledPercentage = flightDraft.Fuel.RCFFuelDepDest2IfERAEnabledPercentage;
            settings.IsERAAirportRequired = flightDraft.Fuel.IsRCFERAAirportRequired;
            settings.IsRCFERAFlight = flightDraft.Fuel.IsRCFERAFlight;
            settings.RCFFuelDepRCFDest2Percentage = flightDraft.Fuel.RCFFuelDepRCFDest2Percentage;
            settings.RCFFuelDEST2ALTNPercentage = flightDraft.Fuel.RCFFuelDEST2ALTNPercentage;

            return settings;
        }

        /// <summary>
        /// Returns null when the DTO is null, when its policy name does not parse as
        /// FuelLoadPolicyType (Enum.TryParse also accepts numeric text), or when either mass is
        /// missing. Otherwise the factory builds the policy and MinimumGainLoss is copied onto it.
        /// </summary>
        public static EFuelPolicy ToASFuelPolicy(EDTOFuelPolicy fuelPolicy)
        {
            if (fuelPolicy != null)
            {
                FuelLoadPolicyType policyType;
                if (Enum.TryParse(fuelPolicy.FuelPolicyEnumString, out policyType))
                {
                    if (fuelPolicy.MassValue != null && fuelPolicy.CompanyFuel != null)
                    {
                        var fuelLoad = fuelPolicy.MassValue.ToASMass();
                        var companyFuel = fuelPolicy.CompanyFuel.ToASMass();
                        var logger = SelnoTix.Utility.ASErrorHandling.ASLogManager.Instance.GetLogger(typeof(DTOFlightDraftConverter));
                        logger.Info("Setting fuel policy: " + fuelPolicy.FuelPolicyEnumString);

                        var fuelPO = EFuelPolicyFactory.CreateFuelPolicy(policyType, fuelLoad, companyFuel);
                        fuelPO.MinimumGainLoss = fuelPolicy.MinimumGainLoss;
                        return fuelPO;
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// Creates the requested contingency type and copies the shared fields from the draft.
        /// MinimumContingencyFuel is set only when present, so an absent value keeps the new
        /// object's default.
        /// </summary>
        private static T CreateInitialContingency<T>(DTOFlightDraft flightDraft) where T : EContingencyFuelSpecification, new()
        {
            T newContigency = new T();

            if (flightDraft.Fuel.EraRcfContingency != null)
            {
                newContigency.ContigencyPercentage = flightDraft.Fuel.EraRcfContingency.ContigencyPercentage;
                newContigency.IncludeContigencencyToAlternates = flightDraft.Fuel.EraRcfContingency.IncludeContigencencyToAlternates;
                newContigency.IncludeContigencyFuelInEndurance = flightDraft.Fuel.EraRcfContingency.IncludeContigencyFuelInEndurance;
                newContigency.ContingencyFuelIsFixed = flightDraft.Fuel.EraRcfContingency.ContingencyFuelIsFixed;
                newContigency.ContigencyMinutes = flightDraft.Fuel.EraRcfContingency.ContigencyMinutes;
                newContigency.ContingencyMinutesIsLesser = flightDraft.Fuel.EraRcfContingency.ContingencyMinutesIsLesser;
                if(flightDraft.Fuel.EraRcfContingency.MinimumContingencyFuel != null)
                {
                    newContigency.MinimumContingencyFuel = flightDraft.Fuel.EraRcfContingency.MinimumContingencyFuel.ToASMass();
                }
            }

            return newContigency;
        }

        /// <summary>
        /// Writes each draft cargo section into the matching compartment of the aircraft state.
        /// Sections that match nothing are logged and skipped, and the whole step is skipped with a
        /// warning when either side is missing.
        /// </summary>
        private static void SetCargoCompartmentList(DTOFlightDraft flightDraft, EFlightSpecification flightSpec)
        {
            if(flightDraft.CargoCompartmentList != null && flightSpec.AircraftState != null && flightSpec.AircraftState.Structure != null && flightSpec.AircraftState.Structure.CargoCompartmentList != null)
            {
                foreach (EDTOCargoSectionLoad cargoSectionLoad in flightDraft.CargoCompartmentList.SectionLoads)
                {
                    ECargoCompartment cargoCompartment = null;

                    // Id 0 means "match by name", taking the first compartment with that
                    // identifier; any other id, including -1, is looked up by Id.
                    if (cargoSectionLoad.Id != 0)
                    {
                        cargoCompartment = (flightSpec.AircraftState.Structure.CargoCompartmentList as ECargoCompartmentList).GetCompartmentById(cargoSectionLoad.Id);
                    }
                    else
                    {
                        cargoCompartment = (flightSpec.AircraftState.Structure.CargoCompartmentList as ECargoCompartmentList).GetCompartmentByName(cargoSectionLoad.SectionIdentifier).FirstOrDefault();
                    }

                    if(cargoCompartment != null)
                    {
                        try
                        {
                            // Any non-zero cargo turns standard luggage off. SetPaxCompartmentList
                            // may turn it back on from the draft afterwards.
                            if(cargoSectionLoad.CargoLoad.ToASMass() != ASMass.Zero)
                            {
                                flightSpec.AircraftState.Structure.PaxCompartmentList.StandardLuggageEnabled = false;
                            }

                            cargoCompartment.CargoWeight = cargoSectionLoad.CargoLoad.ToASMass();
                            ASLog logger = ASLogManager.Instance.GetLogger(typeof(DTOFlightDraftConverter));
                            logger.Info("Successfully loaded Cargo Weight");
                        }
                        catch (ASAircraftConstraintException e)
                        {
                            // A constraint exception from the compartment sets its cargo to zero
                            // instead of aborting the conversion.
                            cargoCompartment.CargoWeight = ASMass.Create<Kilogram>(0.0);
                            ASLog logger = ASLogManager.Instance.GetLogger(typeof(DTOFlightDraftConverter));
                            logger.Info("Failed to load Cargo weight, because the weight trying to be set is probably too high. Setting 0.",e);
                        }
                    }
                    else
                    {
                        ASLog logger = ASLogManager.Instance.GetLogger(typeof(DTOFlightDraftConverter));
                        logger.Warning("Unable to load Cargo Weight because the compartment could not be found.");
                    }
                }
            } else
            {
                ASLog logger = ASLogManager.Instance.GetLogger(typeof(DTOFlightDraftConverter));
                logger.Warning("Unable to set Cargo Compartment List - loadedFlightSpec.CargoCompartmentList == null or flightSpec has not yet initialized aircraftState");
            }
        }

        /// <summary>
        /// Copies the auto-luggage flag, then fills each matching pax compartment. Compartments are
        /// matched with the same Id-or-name rule as cargo, and unmatched sections are skipped
        /// silently.
        /// </summary>
        private static void SetPaxCompartmentList(DTOFlightDraft flightDraft, EFlightSpecification flightSpec)
        {
            if (flightSpec.AircraftState != null && flightSpec.AircraftState.Structure != null && flightSpec.AircraftState.Structure.PaxCompartmentList != null && flightDraft.PaxCompartmentList != null)
            {
                flightSpec.AircraftState.Structure.PaxCompartmentList.StandardLuggageEnabled = flightDraft.PaxCompartmentList.EnableAutoLuggage;
                foreach (EDTOPaxSectionLoad paxLoad in flightDraft.PaxCompartmentList.SectionLoads)
                {
                    EPaxCompartment paxComp = null;

                    if (paxLoad.Id != 0)
                    {
                        paxComp = (flightSpec.AircraftState.Structure.PaxCompartmentList as EPaxCompartmentList).GetCompartmentById(paxLoad.Id);
                    }
                    else
                    {
                        paxComp = (flightSpec.AircraftState.Structure.PaxCompartmentList as EPaxCompartmentList).GetCompartmentByName(paxLoad.SectionIdentifier).FirstOrDefault();
                    }

                    if (paxComp != null)
                    {
                        // The load type is switched on the compartment first, so the cast that
                        // follows reads the load of the new type.
                        if (paxLoad.PaxLoad.IsStandardPaxLoad)
                        {
                            paxComp.SetPaxLoadType(PaxLoadType.StandardPaxLoad, false);
                            var standardPaxLoad = paxComp.PaxLoad as EStandardPaxLoad;
                            if (paxLoad.PaxLoad != null)
                            {
                                standardPaxLoad.MalePax = paxLoad.PaxLoad.NumberOfMales;
                                standardPaxLoad.InfantPax = paxLoad.PaxLoad.NumberOfInfants;
                                standardPaxLoad.FemalePax = paxLoad.PaxLoad.NumberOfFemales;
                                standardPaxLoad.ChildPax = paxLoad.PaxLoad.NumberOfChildren;
                                ASLog logger = ASLogManager.Instance.GetLogger(typeof(DTOFlightDraftConverter));
                                logger.Info("Successfully set PAX");
                            }
                        }
                        else
                        {
                            // Adult loads take the draft's TotalPaxLoad as their single adult
                            // count.
                            paxComp.SetPaxLoadType(PaxLoadType.AdultLoad, false);
                            var adultPaxLoad = paxComp.PaxLoad as EAdultPaxLoad;
                            if (paxLoad.PaxLoad != null)
                            {
                                adultPaxLoad.AdultPax = paxLoad.PaxLoad.TotalPaxLoad;
                                ASLog logger = ASLogManager.Instance.GetLogger(typeof(DTOFlightDraftConverter));
                                logger.Info("Successfully set PAX");
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Every crew member in every section is added by crew type to the aircraft state's crew
        /// list. Members are grouped only by type here, not by the DTO section they came from.
        /// </summary>
        private static void SetCrewCompartmentList(DTOFlightDraft flightDraft, EFlightSpecification flightSpec)
        {
            if (flightDraft.Crew != null)
            {
                foreach (EDTOCrewSectionLoad crewLoad in flightDraft.Crew.SectionLoads)
                {
                    foreach (EDTOCrewMember crewMember in crewLoad.CrewMembers)
                    {
                        var logicCrewMember = new ECrewMember();
                        logicCrewMember.CrewMemberID = crewMember.CrewMemberID;
                        logicCrewMember.FullName = crewMember.Fullname;
                        logicCrewMember.GSMNumber = crewMember.GSMNumber;
                        logicCrewMember.IDNumber = crewMember.IDNumber;

                        // A blank type string means cabin crew (CBN). Enum.Parse throws on a name
                        // that is not a CrewType.
                        CrewType crewType = CrewType.CBN;

                        if (!string.IsNullOrWhiteSpace(crewMember.CrewTypeEnumString))
                        {
                            crewType = (CrewType)Enum.Parse(typeof(CrewType), crewMember.CrewTypeEnumString);
                        }

                        // Without an aircraft state, each member is logged as a critical error and
                        // dropped.
                        if (flightSpec.AircraftState != null)
                        {
                            flightSpec.AircraftState.Structure.CrewCompartmentList.AddCrewByType(logicCrewMember, crewType);

                            ASLog logger = ASLogManager.Instance.GetLogger(typeof(DTOFlightDraftConverter));
                            logger.Info("Setting crew member: " + logicCrewMember.FullName);
                        }
                        else
                        {
                            ASLog logger = ASLogManager.Instance.GetLogger(typeof(DTOFlightDraftConverter));
                            logger.CriticalError("SetCrewCompartmentList: Couldn't add crew member, as aircraft state is null - probably due to an unrecognized aircraft type.");
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Reads the draft's circles to restore the custom circle and the display flags. It then
        /// rebuilds the structural circles from the aircraft's ETOPS certificates. Nothing happens
        /// without an aircraft.
        /// </summary>
        private static void SetETOPSCircleList(EAircraft aircraft, DTOFlightDraft flightDraft, EFlightSpecification flightSpec)
        {
            bool ShowOnMapOption1 = false;
            bool ShowOnCBOption1 = false;

            bool ShowOnMapOption2 = false;
            bool ShowOnCBOption2 = false;

            bool ShowOnMapOption3 = false;
            bool ShowOnCBOption3 = false;
            if (aircraft != null)
            {
                if (flightDraft.EtopsCircleList != null && flightDraft.EtopsCircleList.ETOPSCircles.Count() > 0)
                {
                    foreach (EDTOETOPSCircle circle in flightDraft.EtopsCircleList.ETOPSCircles)
                    {
                        // A custom circle is restored only when its distance parses as an integer.
                        // An unparsable time still yields a zero-minute TimeSpan, because TryParse
                        // leaves the value at 0.
                        if (circle.TypeOfCircle.Equals(TypeOfETOPSCircle.CUSTOM.ToString()))
                        {
                            int resultFlightDistance = 0;
                            int resultFlightTime = 0;

                            if (Int32.TryParse(circle.FlightDistance, out resultFlightDistance))
                            {
                                var flightDistanceNm = ASLength.Create<NauticalMile>(resultFlightDistance);

                                Int32.TryParse(circle.FlightTime, out resultFlightTime);
                                TimeSpan timeSpanFlightTime = new TimeSpan(0, resultFlightTime, 0);

                                flightSpec.ETOPSCircleCustom = new EETOPSCircle { TypeOfCircle = TypeOfETOPSCircle.CUSTOM, FlightDistance = flightDistanceNm, FlightTime = timeSpanFlightTime, ShowOnCB = circle.ShowOnCB, ShowOnMap = circle.ShowOnMap };
                            }
                        }

                        // Circle types are matched by enum name. When several circles share a
                        // type, the last one's flags win, because each match overwrites the
                        // previous values.
                        if (circle.TypeOfCircle.Equals(TypeOfETOPSCircle.EMERGENCY.ToString()))
                        {
                            ShowOnCBOption1 = circle.ShowOnCB;
                            ShowOnMapOption1 = circle.ShowOnMap;
                        }

                        if (circle.TypeOfCircle.Equals(TypeOfETOPSCircle.OEI.ToString()))
                        {
                            ShowOnCBOption2 = circle.ShowOnCB;
                            ShowOnMapOption2 = circle.ShowOnMap;
                        }

                        if (circle.TypeOfCircle.Equals(TypeOfETOPSCircle.LTE.ToString()))
                        {
                            ShowOnCBOption3 = circle.ShowOnCB;
                            ShowOnMapOption3 = circle.ShowOnMap;
                        }
                    }
                }

                // The first three certificates become the EMERGENCY, OEI and LTE circles, keyed 0,
                // 1 and 2; any further certificates are ignored. The dictionary is replaced even
                // when there are no certificates.
                int index = 0;
                flightSpec.ETOPSCirclesStructual = new Dictionary<int, IEETOPSCircle>();
                foreach (SelnoTix.Domain.Aircraft.Entity.EAircraftETOPSCertification etops in aircraft.GetEtopsCertificates())
                {
                    if (index == 0)
                    {
                        var circle = new EETOPSCircle { TypeOfCircle = TypeOfETOPSCircle.EMERGENCY, FlightDistance = etops.EmergencyFlightDistance, FlightTime = etops.EmergencyFlightTime.TimeSpan, ShowOnCB = ShowOnCBOption1, ShowOnMap = ShowOnMapOption1 };
                        flightSpec.ETOPSCirclesStructual.Add(index, circle);
                    }

                    if (index == 1)
                    {
                        var circle = new EETOPSCircle { TypeOfCircle = TypeOfETOPSCircle.OEI, FlightDistance = etops.EmergencyFlightDistance, FlightTime = etops.EmergencyFlightTime.TimeSpan, ShowOnCB = ShowOnCBOption2, ShowOnMap = ShowOnMapOption2 };
                        flightSpec.ETOPSCirclesStructual.Add(index, circle);
                    }

                    if (index == 2)
                    {
                        var circle = new EETOPSCircle { TypeOfCircle = TypeOfETOPSCircle.LTE, FlightDistance = etops.EmergencyFlightDistance, FlightTime = etops.EmergencyFlightTime.TimeSpan, ShowOnCB = ShowOnCBOption3, ShowOnMap = ShowOnMapOption3 };
                        flightSpec.ETOPSCirclesStructual.Add(index, circle);
                    }

                    index++;
                }
            }

        }

        /// <summary>
        /// Returns null for blank or unparsable names; otherwise wraps the parsed enum value.
        /// </summary>
        private static IEATCTypeOfFlight ToATCTypeOfFlight(string typeOfFlightName)
        {
            if (!string.IsNullOrWhiteSpace(typeOfFlightName))
            {
                IEATCTypeOfFlightEnum type;

                if (Enum.TryParse(typeOfFlightName, out type))
                {
                    return new EATCTypeOfFlight(type);
                }
            }

            return null;
        }

        /// <summary>
        /// Only decides and sets nothing. It returns true when the user's configuration enables
        /// local time and departure or destination local time failed, or when a present ALT1 or
        /// ALT2 local time failed.
        /// </summary>
        private static bool SetLocalTimeForAirports(EFlightSpecification flightSpec)
        {

            bool shouldSetLocalTime = false;

            if (ConfigurationHelper.GetConfiguration(flightSpec.User).Features.LocalTimeOnBool)
            {
                if (!flightSpec.DepartureLocalTime.Succes || !flightSpec.DestintationLocalTime.Succes ||
                    flightSpec.ALT1 != null && !flightSpec.ALT1LocalTime.Succes ||
                    flightSpec.ALT2 != null && !flightSpec.ALT2LocalTime.Succes)
                {
                    shouldSetLocalTime = true;
                }
            }

            return shouldSetLocalTime;

        }

        /// <summary>
        /// Item 18 is locked, cleared and then filled from the draft's string in that order, so the
        /// result holds only the draft's text.
        /// </summary>
        private static void SetATCItem18Code(string ATCItem18Code, IEFlightSpecification flightSpec)
        {
            flightSpec.ATCItem18.IsLockedForUpdates = true;
            flightSpec.ATCItem18.Clear();
            flightSpec.ATCItem18.Append(ATCItem18Code, true, true);
        }
    }
}
