/*
 * Builds the flat FLTFile record for a PPS calculation from a flight specification and an optional
 * route. Along the way it turns entity objects into identifiers, pound and minute values, and
 * culture-fixed strings. GetFLTFileData first checks the aircraft, then fills the record section
 * by section: header and account, airports and runways, times, alternates, reserves and holding,
 * aircraft and load, fuel policy, ETOPS, adequate airports, RCF, winds, SID/STAR, ATC remarks,
 * mass limits and MEL. Sub-parts go to other helpers on this class, such as the route, crew,
 * SID/STAR and settings writers. Dispatch and forced calculations are narrowed to Main after their
 * original name is recorded, and a closing block of calculation-type overrides wins over earlier
 * assignments. The method also replaces the instance's additional airport information manager and
 * rewrites flightSpec.AdequateAirportList, so the input specification changes as a side effect.
 */
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.Aircraft.Entity;
using SelnoTix.Domain.Aircraft.Entity.Profiles;
using SelnoTix.Domain.Airport;
using SelnoTix.Domain.ASFlight.Entity;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification;
using SelnoTix.Domain.ASFlight.Entity.SingleEngineOps;
using SelnoTix.Domain.ASFlight.FlightCalculation;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.Mediator;
using SelnoTix.Domain.ASFlight.PPSEXECalculationHandling.Interfaces;
using SelnoTix.Domain.ASFlight.TemplateHandling;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.Enums;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.ASRoute.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASUnits.ASMass;
using ConfigurationUtilities;
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Globalization;
using System.Linq;
using VB.SelnoTix.LegacyFoundation.ASFLTFileFoundation;

namespace SelnoTix.Domain.ASFlight.PPSEXECalculationHandling
{
    public partial class PPSEXECalculationDataHelper : IPPSEXECalculationDataHelper
    {
        /// <summary>
        /// Returns a new FLTFile for one calculation, with calcGuid copied into CalculationId.
        /// route may be null; every route-based value then comes from the specification, and
        /// route-only parts such as SID/STAR, stay items and the EET placeholder are skipped.
        /// Exceptions are thrown deliberately for a missing aircraft or state, a zero fuel mass
        /// above the maximum on the checked load path, an unsupported fuel policy type, and any
        /// failure inside SetPPSSettings. Failures while reading the tolerance setting or writing
        /// aircraft data are only logged.
        /// </summary>
        public FLTFile GetFLTFileData(IEFlightSpecification flightSpecfication, EFlightRoute route, EFlightCalculationType flightCalculationType, Guid calcGuid)
        {
            // The interface argument is cast to the concrete specification class, so any other
            // implementation fails here with InvalidCastException before anything is written.
            FlightSpecification.EFlightSpecification flightSpec = (FlightSpecification.EFlightSpecification)flightSpecfication;

            // The aircraft and its state are both read without checks later (profiles, structure,
            // ATC info, templates), so the method refuses to start without them.
            if (flightSpec.Aircraft == null || flightSpec.AircraftState == null)
                throw new SelnoTix.Domain.Aircraft.ASAircraftDataLoadException("Aircraft is not specified.");

            // The manager is kept in an instance field and recreated for the specification's user
            // on every call, so calls for different users on one helper instance replace each
            // other's manager.
            m_AdditionalAirportInformationManager = MAdditionalAirportInformationManager.CreateManagerInstance(flightSpec.User);
            IEAircraft acLocal = flightSpec.Aircraft;
            // Pounds are the fallback unit. This unit is used only for AircraftDryEmptyMass near
            // the end; every other mass in the file is converted to pounds explicitly.
            IMassUnit massUnit = new Pound();
            {
                var withBlock = acLocal;
                // The null-conditional chain keeps pounds when the aircraft type or its weight
                // unit is absent; a type whose weight unit is set makes the dry empty mass be
                // written in that unit instead.
                if (withBlock?.Type?.WeightUnit != null)
                    massUnit = withBlock.Type.WeightUnit;
            }
            IEAircraftState ast = flightSpec.AircraftState;
            var retval = new FLTFile();
            // The format version is always the literal "1", and the application version starts
            // empty, so an unset specification version yields an empty string rather than null.
            retval.FLTVersion = "1";
            retval.ApplicationVersion = "";
            retval.CalculationId = calcGuid;
            if (!String.IsNullOrEmpty(flightSpec.ApplicationVersion))
            {
                retval.ApplicationVersion = flightSpec.ApplicationVersion;
            }

            // CalculationType keeps the caller's original name while the local variable is
            // narrowed next, so this field is the only place where a dispatch or forced
            // calculation stays distinguishable from Main.
            retval.CalculationType = flightCalculationType.ToString();
            if (flightCalculationType == EFlightCalculationType.DispatchCalculation || flightCalculationType == EFlightCalculationType.ForceCalculation)
            {
                // From here on, dispatch and forced calculations follow every Main branch of this
                // method: time zone offsets, alternates, RCF route data, flight level optimisation
                // and PDP data.
                flightCalculationType = EFlightCalculationType.Main;
            }
            retval.FlightCalculationType = flightCalculationType.ToString();
            // Parsing the PPS8 name back into the enum and casting it gives the same number as
            // casting PPSCalcUploadType.PPS8 directly. That number, as text, is the default footer
            // part unless the specification supplies a non-empty one.
            retval.FooterTextPart = ((int)Enum.Parse(typeof(PPSCalcUploadType), PPSCalcUploadType.PPS8.ToString())).ToString();
            if (!String.IsNullOrEmpty(flightSpec.FooterTextPart))
            {
                retval.FooterTextPart = flightSpec.FooterTextPart;
            }
            retval.AccountName = flightSpec.User.CurrentAccount.Name;
            try
            {
                // An absent, empty or non-numeric setting leaves DistCompareToleranceInNM
                // untouched. The local default of 2 is never written, because it only serves as
                // the initial value of the out parameter. A setting of "5" is written as "5".
                string distanceComparisonToleranceString = ConfigurationManager.AppSettings["DistanceComparisonToleranceInNM"];
                int distanceComparisonToleranceInNM = 2;
                if (!string.IsNullOrEmpty(distanceComparisonToleranceString) 
                    && Int32.TryParse(distanceComparisonToleranceString, out distanceComparisonToleranceInNM))
                {
                    retval.DistCompareToleranceInNM = distanceComparisonToleranceInNM.ToString();
                }
            }
            catch (Exception genEx)
            {
                // Configuration access problems are logged as warnings and do not stop the build.
                ASLogManager.Instance.GetLogger(GetType()).Warning("Failed to read distanceComparisonToleranceString from app setting", genEx);
            }
            retval.ShouldCarryMaxLoad = flightSpec.ShouldCarryMaxCargo;
            try
            {
                // Aircraft data is written in its own guarded step. An exception from it is logged
                // as a warning, and the rest of the file is still produced, possibly with those
                // fields unset.
                WriteAircraftData(flightSpec, retval);
            }
            catch (Exception e)
            {
                ASLogManager.Instance.GetLogger(GetType()).Warning("Failed to write aircraft data", e);
            }

            retval.Ident = flightSpec.FLTNumber;
            retval.ATCId = flightSpec.ATCCallsign;
            retval.CommercialFlightNumber = flightSpec.CommercialFlightNumber;

            // Null military and URF identifiers become empty strings, so these two fields are
            // never null in the file.
            retval.URFMilitaryId = flightSpec.URFMilitaryId ?? string.Empty;
            retval.URFId = flightSpec.URFId ?? string.Empty;
            // ADEP starts as the specification's departure airport, but the route's departure
            // airport replaces it below whenever the route has one.
            retval.ADEP = flightSpec.DepartureAirport.Identifier;
            // The departure runway is written only when the route starts at the specification's
            // departure airport; a route starting anywhere else gets no departure runway from this
            // check.
            if (flightSpec.DepartureRunway != null && route != null && route.DepartureAirport != null && ((EAirportRoutePart)route.DepartureAirport).Airport != null &&
                flightSpec.DepartureAirport.Identifier == ((EAirportRoutePart)route.DepartureAirport).Airport.Identifier)
            {
                retval.DepartureRunway = flightSpec.DepartureRunway.Identifier;
            }

            retval.DEST = flightSpec.DestinationAirport.Identifier;
            // Works out runways for the leg the route describes and needs a destination runway in
            // the specification. A route ending at the destination gets the destination runway. A
            // route ending at ALT1 departs from the destination runway and arrives at the ALT1
            // runway. A route ending at ALT2 departs from the ALT1 runway under NONJAR when one is
            // set, otherwise from the destination runway.
            if (flightSpec.DestinationRunway != null && route != null && route.DestinationAirport != null && ((EAirportRoutePart)route.DestinationAirport).Airport != null)
            {
                if (flightSpec.DestinationAirport.Identifier == ((EAirportRoutePart)route.DestinationAirport).Airport.Identifier)
                {
                    retval.DestinationRunway = flightSpec.DestinationRunway.Identifier;
                }
                if (flightSpec.ALT1 != null && flightSpec.ALT1.Identifier == ((EAirportRoutePart)route.DestinationAirport).Airport.Identifier)
                {
                    // Example: destination runway 27 and ALT1 runway 09, on a route ending at
                    // ALT1, give departure runway 27 and destination runway 09. Without an ALT1
                    // runway, the destination runway is left unchanged.
                    retval.DepartureRunway = flightSpec.DestinationRunway.Identifier;
                    if (flightSpec.ALT1Runway != null)
                    {
                        retval.DestinationRunway = flightSpec.ALT1Runway.Identifier;
                    }
                }
                // The ALT2 check runs after the ALT1 check, so if ALT1 and ALT2 share an
                // identifier, the ALT2 runways are the ones kept.
                if (flightSpec.ALT2 != null && flightSpec.ALT2.Identifier == ((EAirportRoutePart)route.DestinationAirport).Airport.Identifier)
                {
                    if (flightSpec.UseNONJARCalculation && flightSpec.ALT1Runway != null)
                    {
                        retval.DepartureRunway = flightSpec.ALT1Runway.Identifier;
                    }
                    else
                    {
                        retval.DepartureRunway = flightSpec.DestinationRunway.Identifier;
                    }
                    if (flightSpec.ALT2Runway != null)
                    {
                        retval.DestinationRunway = flightSpec.ALT2Runway.Identifier;
                    }
                }
            }

            // Route endpoints override the specification's airports, so for a route ending at
            // ALT1, DEST becomes the ALT1 identifier.
            if (route != null && route.DepartureAirport != null && ((EAirportRoutePart)route.DepartureAirport).Airport != null)
            {
                retval.ADEP = ((EAirportRoutePart)route.DepartureAirport).Airport.Identifier;
            }
            if (route != null && route.DestinationAirport != null && ((EAirportRoutePart)route.DestinationAirport).Airport != null)
            {
                retval.DEST = ((EAirportRoutePart)route.DestinationAirport).Airport.Identifier;
            }
            
            // Offsets are sent only for Main, which here includes dispatch and forced
            // calculations. Each airport is filled only when its local time lookup reports
            // success; the others keep the FLTFile defaults.
            if(flightCalculationType == EFlightCalculationType.Main)
            {
                // Adding DST offset and timezone offset
                if(flightSpec.DestintationLocalTime != null && flightSpec.DestintationLocalTime.Succes)
                {
                    retval.DESTDaylightSavingInSec = flightSpec.DestintationLocalTime.DaylightSavingsOffset;
                    retval.DESTTimeZoneOffsetInSec = flightSpec.DestintationLocalTime.TimezoneOffsetInSeconds;
                }

                if (flightSpec.DepartureLocalTime != null && flightSpec.DepartureLocalTime.Succes)
                {
                    retval.ADEPDaylightSavingInSec = flightSpec.DepartureLocalTime.DaylightSavingsOffset;
                    retval.ADEPTimeZoneOffsetInSec = flightSpec.DepartureLocalTime.TimezoneOffsetInSeconds;
                }

                if (flightSpec.ALT1LocalTime != null && flightSpec.ALT1LocalTime.Succes)
                {
                    retval.ALT1DaylightSavingInSec = flightSpec.ALT1LocalTime.DaylightSavingsOffset;
                    retval.ALT1TimeZoneOffsetInSec = flightSpec.ALT1LocalTime.TimezoneOffsetInSeconds;
                }

                if (flightSpec.ALT2LocalTime != null && flightSpec.ALT2LocalTime.Succes)
                {
                    retval.ALT2DaylightSavingInSec = flightSpec.ALT2LocalTime.DaylightSavingsOffset;
                    retval.ALT2TimeZoneOffsetInSec = flightSpec.ALT2LocalTime.TimezoneOffsetInSeconds;
                }
            }
            // STD is the departure time as 24-hour hours and minutes, so 09:30 becomes "0930". DOF
            // is the same instant as a four-digit year, month and day with no separators.
            retval.STD = flightSpec.DepartureTime.ToString("HHmm");
            retval.DOF = flightSpec.DepartureTime.ToString("yyyyMMdd");
            // Prices use the en-GB culture, whose decimal separator is a dot, so the text does not
            // depend on the server culture. Fuel costs are converted to dollars first, and a
            // missing cost becomes an empty string.
            retval.FuelCostPerLiter = flightSpec.FuelCostPerLiter == null ? string.Empty : flightSpec.FuelCostPerLiter.In<SelnoTix.Utility.ASUnits.Currency.Dollar>().ToString(CultureInfo.CreateSpecificCulture("en-GB"));
            retval.FuelCostPerLbs = flightSpec.FuelCostPerLbs == null ? string.Empty : flightSpec.FuelCostPerLbs.In<SelnoTix.Utility.ASUnits.Currency.Dollar>().ToString(CultureInfo.CreateSpecificCulture("en-GB"));
            retval.AircraftPrice = acLocal.OperationalCost.ToString(CultureInfo.CreateSpecificCulture("en-GB"));
            retval.DepFuelPrice = flightSpec.DepartureFuelPrice.ToString(CultureInfo.CreateSpecificCulture("en-GB"));
            retval.DestFuelPrice = flightSpec.DestinationFuelPrice.ToString(CultureInfo.CreateSpecificCulture("en-GB"));
            retval.ShowMassBalanceWarnings = flightSpec.ShowMassAndBalanceWarningsOnFlightlog;
            // DateTime.MinValue marks an unset arrival time, in which case the field is left
            // alone.
            if (flightSpec.ScheduledTimeOfArrival != DateTime.MinValue)
            {
                retval.ScheduledTimeOfArrival = flightSpec.ScheduledTimeOfArrival.ToString("HHmm");
            }
            // The route's flight level is used when the route overrides levels or for either route
            // comparison type, but only when a route exists; a null route always falls back to the
            // specification's level. Route comparisons may recalculate FL again in the closing
            // switch.
            if (route != null && (route.RouteFlightLevelOverrides || flightCalculationType == EFlightCalculationType.RouteCompareAdvanced || flightCalculationType == EFlightCalculationType.RouteCompareSimple))
            {
                retval.FL = route.FlightLevel.ToString();
            }
            else
            {
                retval.FL = flightSpec.Flightlevel.ToString();
            }
            // Zero or negative minimum gain/loss values are not written.
            if (flightSpec.FuelPolicy != null && flightSpec.FuelPolicy.MinimumGainLoss > 0)
            {
                retval.MinimumGainLoss = flightSpec.FuelPolicy.MinimumGainLoss.ToString();
            }
            // Route-dependent fields are filled by a separate helper using the already narrowed
            // calculation type, so dispatch and forced calculations reach it as Main.
            GetFLTFileRouteData(flightSpec, route, retval, flightCalculationType);
            // Alternates are described only for Main and Recalculate. Each alternate's flight
            // level comes from its own route when that route overrides levels, otherwise from the
            // specification's per-alternate level. A missing alternate is written as an empty
            // identifier with no level or runway.
            if (flightCalculationType == EFlightCalculationType.Main || flightCalculationType == EFlightCalculationType.Recalculate)
            {
                retval.ALT1 = flightSpec.ALT1 == null ? "" : flightSpec.ALT1.Identifier;
                if (flightSpec.ALT1 != null)
                {
                    if (flightSpec.ALT1Route != null && flightSpec.ALT1Route.RouteFlightLevelOverrides)
                    {
                        retval.FLA1 = flightSpec.ALT1Route.FlightLevel.ToString();
                    }
                    else
                    {
                        retval.FLA1 = flightSpec.FlightlevelAlt1.ToString();
                    }
                    if (flightSpec.ALT1Runway != null)
                    {
                        retval.ALT1Runway = flightSpec.ALT1Runway.Identifier;
                    }
                }
                retval.ALT2 = flightSpec.ALT2 == null ? "" : flightSpec.ALT2.Identifier;
                if (flightSpec.ALT2 != null)
                {
                    if (flightSpec.ALT2Route != null && flightSpec.ALT2Route.RouteFlightLevelOverrides)
                    {
                        retval.FLA2 = flightSpec.ALT2Route.FlightLevel.ToString();
                    }
                    else
                    {
                        retval.FLA2 = flightSpec.FlightlevelAlt2.ToString();
                    }
                    if (flightSpec.ALT2Runway != null)
                    {
                        retval.ALT2Runway = flightSpec.ALT2Runway.Identifier;
                    }
                }
                // For other calculation types, the takeoff alternate identifier is still written
                // further down, but without its flight level or runway.
                retval.TakeOffAlternate = flightSpec.DALT == null ? "" : flightSpec.DALT.Identifier;
                if (flightSpec.DALT != null)
                {
                    if (flightSpec.DALTRoute != null && flightSpec.DALTRoute.RouteFlightLevelOverrides)
                    {
                        retval.FLDALT = flightSpec.DALTRoute.FlightLevel.ToString();
                    }
                    else
                    {
                        retval.FLDALT = flightSpec.FlightlevelDAlt.ToString();
                    }
                    if (flightSpec.DALTRunway != null)
                    {
                        retval.TOALTRunway = flightSpec.DALTRunway.Identifier;
                    }
                }
            }
            // When no load type is selected, the file says load type "1".
            retval.LoadType = flightSpec.SelectedLoadType == null ? "1" : flightSpec.SelectedLoadType.TypeId.ToString();
            if (flightSpec.FuelPolicy != null)
            {
                retval.FuelPolicyComment = flightSpec.FuelPolicy.Comment;
            }

            // Each reserve component is written only when present, with masses in pounds and times
            // in minutes, so an absent component leaves its field at the FLTFile default.
            if (flightSpec.ReserveFuelSpecification != null)
            {
                if (flightSpec.ReserveFuelSpecification.FinalReserveMass != null)
                    retval.FinalFuelInLbs = flightSpec.ReserveFuelSpecification.FinalReserveMass.In<Pound>().ToString();

                if(flightSpec.ReserveFuelSpecification.AdditionalReserveMass != null)
                    retval.AdditionalFuelInLbs = flightSpec.ReserveFuelSpecification.AdditionalReserveMass.In<Pound>().ToString();

                if (flightSpec.ReserveFuelSpecification.FinalReserveTime != null)
                    retval.FinalFuelInMin = flightSpec.ReserveFuelSpecification.FinalReserveTime.In<SelnoTix.Utility.ASUnits.Time.Minute>().ToString();

                if (flightSpec.ReserveFuelSpecification.AdditionalReserveTime!= null)
                    retval.AdditionalFuelInMin = flightSpec.ReserveFuelSpecification.AdditionalReserveTime.In<SelnoTix.Utility.ASUnits.Time.Minute>().ToString();
            }

            // Holding data is described only when a holding specification exists and reports
            // itself valid for calculation; otherwise only a holding type is written, taken from a
            // default holding profile.
            if (flightSpec.HoldingFuelSpecification != null && flightSpec.HoldingFuelSpecification.IsValidForCalculation())
            {
                retval.HoldingType = flightSpec.HoldingFuelSpecification.HoldingFuelType.TranslatetoPPSEXE();
                // Manual holding fuel is written in pounds with the invariant culture only when
                // the manual flag is set. The textual holding specification is written only when
                // that flag is clear, so at most one of the two is filled.
                if (flightSpec.HoldingFuelSpecification.HoldingFuelManuel != null && flightSpec.HoldingFuelSpecification.IsFuelManuel)
                {
                    retval.HoldingFuelManuel = flightSpec.HoldingFuelSpecification.HoldingFuelManuel.In<Pound>().ToString(System.Globalization.CultureInfo.InvariantCulture);

                }

                if (!string.IsNullOrEmpty(flightSpec.HoldingFuelSpecification.HoldingSpecification) && !flightSpec.HoldingFuelSpecification.IsFuelManuel)
                {
                    retval.HoldingSpecification = flightSpec.HoldingFuelSpecification.HoldingSpecification;
                    // A value without a percent sign is treated as a time and gets a plus inserted
                    // after its first two characters, so "0030" becomes "00+30". A percentage
                    // passes through unchanged. Insert needs at least two characters.
                    if (!flightSpec.HoldingFuelSpecification.HoldingSpecification.Contains("%"))
                    {
                        retval.HoldingSpecification = flightSpec.HoldingFuelSpecification.HoldingSpecification.Insert(2, "+");
                    }
                }

                if (flightSpec.HoldingFuelSpecification.HoldingFuelCruiseProfile != null)
                {
                    IEAircraftCruiseProfile holdingProfile = flightSpec.HoldingFuelSpecification.HoldingFuelCruiseProfile;
                    // Interpolated profiles are identified by their index in a separate field and
                    // others by their Id, so exactly one of the two profile fields is written.
                    if (holdingProfile is EInterpolatedCruiseProfile)
                    {
                        retval.InterpolatedHoldingFuelCruiseProfileMachIndex = holdingProfile.Index.ToString();
                    }
                    else
                    {
                        retval.HoldingFuelCruiseProfile = holdingProfile.Id.ToString();
                    }
                    // The Mach-indexed test comes first, then cost-indexed; any other profile,
                    // interpolated or not, is labelled NONINDEXED. A profile without a name is
                    // shown as "??".
                    if (holdingProfile is EInterpolatedMachProfile)
                    {
                        retval.HoldingFuelCruiseProfileType = "MACHINDEXED";
                    }
                    else if (holdingProfile is EInterpolatedCostIndexProfile)
                    {
                        retval.HoldingFuelCruiseProfileType = "COSTINDEXED";
                    }
                    else
                    {
                        retval.HoldingFuelCruiseProfileType = "NONINDEXED";
                    }
                    retval.HoldingFuelCruiseProfileStarTxtCruise = !string.IsNullOrEmpty(holdingProfile.Name) ? holdingProfile.Name : "??";
                }
            }
            else
            {
                // With no usable holding specification the type still has to be filled, so a new
                // holding profile with a default fuel flow profile is translated to supply it.
                retval.HoldingType = new EAircraftHoldingProfileV2() { FuelFlowProfile = default(FuelFlowProfile) }.TranslatetoPPSEXE();
            }

            if (flightSpec.FuelPolicy != null)
            {
                retval.FuelPolicyComment = flightSpec.FuelPolicy.Comment;
            }

            //if PPS416FT use holding type for track comparison flight
            if (!string.IsNullOrEmpty(retval.RouteRemark) && retval.RouteRemark.Equals("PPS416FT"))
            {
                // The override applies to Main, which includes dispatch and forced calculations,
                // and to both route comparisons. It replaces whatever holding type was set above.
                if (flightCalculationType.Equals(EFlightCalculationType.Main) ||
                    flightCalculationType.Equals(EFlightCalculationType.RouteCompareSimple) ||
                    flightCalculationType.Equals(EFlightCalculationType.RouteCompareAdvanced))
                {
                    retval.HoldingType = retval.RouteRemark;
                }
            }

            // FBO aircraft take a short path: only tail number, aircraft type and true air speed
            // are written, under the fixed id "FBO". The mass and balance, profile, load, crew and
            // fuel fields below are skipped.
            if (acLocal is EFBOAircraft)
            {
                // flightSpec.Aircraft is the same reference as acLocal, so this as-cast matches
                // the type check above.
                EFBOAircraft fboAircraft = flightSpec.Aircraft as EFBOAircraft;
                retval.AircraftId = "FBO";
                retval.FBOAircraftTailnumber = fboAircraft.TailNumber;
                retval.FBOTypeOfAircraft = fboAircraft.ATCInfo.TypeOfAircraft;
                retval.FBOTrueAirSpeed = fboAircraft.TrueAirSpeed.ToString();
            }
            else
            {
                // Non-FBO states are cast to the concrete EAircraftState, so any other
                // IEAircraftState implementation throws here.
                EAircraftState acs = (EAircraftState)flightSpec.AircraftState;
                var basicOperatingState = acs.CreateBasicOperatingClone();
                // The dry operating arm is the centre of gravity of the basic operating state,
                // rounded to two decimals and written with a dot separator, so 12.3456 becomes
                // "12.35".
                retval.DryOperatingMassArm = Math.Round(basicOperatingState.CalculateCenterOfGravity().BaseValue, 2).ToString(CultureInfo.InvariantCulture);
                retval.AircraftId = acLocal.Name;

                // Uses the same profile encoding as holding: interpolated profiles by index and
                // others by Id, then a Mach, cost-index or non-indexed label and a "??" name
                // fallback.
                if (acs.CurrentCruiseProfile is EInterpolatedCruiseProfile)
                {
                    retval.InterpolatedCruiseProfileMachIndex = acs.CurrentCruiseProfile.Index.ToString();
                }
                else
                {
                    retval.CruiseProfile = acs.CurrentCruiseProfile.Id.ToString();
                }

                if (acs.CurrentCruiseProfile is EInterpolatedMachProfile)
                {
                    retval.CruiseProfileType = "MACHINDEXED";
                }
                else if (acs.CurrentCruiseProfile is EInterpolatedCostIndexProfile)
                {
                    retval.CruiseProfileType = "COSTINDEXED";
                }
                else
                {
                    retval.CruiseProfileType = "NONINDEXED";
                }

                retval.CruiseProfileStarTxtCruise = !string.IsNullOrEmpty(acs.CurrentCruiseProfile.Name) ? acs.CurrentCruiseProfile.Name : "??";
                // The alternate cruise profile is optional, while the climb, descend and
                // configuration objects are read without checks and must be present.
                if (acs.CurrentAlternateCruiseProfile != null)
                {
                    retval.AlternateCruiseProfile = acs.CurrentAlternateCruiseProfile.Id.ToString();
                }

                retval.ClimbProfile = acs.CurrentClimbProfile.Id.ToString();
                retval.DescendProfile = acs.CurrentDescendProfile.Id.ToString();
                retval.AircraftConfiguration = acs.CurrentConfiguration.Id.ToString();
                retval.UseStandardLuggage = flightSpec.AircraftState.Structure.PaxCompartmentList.StandardLuggageEnabled;

                // Weight distribution fields are written by a helper before the load switch. For
                // load types 2 and 3, the switch then sets CargoMassDistr, PaxDistr and
                // PaxMassDistr, so those are the final values.
                writeWeightDistributionParameters(retval, flightSpec);

                var zeroFuelMass = flightSpec.ZeroFuelMass;

                // Zero fuel mass is written in pounds, and the same mass object is compared with
                // the maximum zero fuel mass below.
                retval.ZeroFuelMass = zeroFuelMass.In<Pound>(0).ToString();
                ASLogManager.Instance.GetLogger(GetType()).DebugFormat("PPS-5776 - LoadType: {0} - ZeroFuelMass: {1}", retval.LoadType, retval.ZeroFuelMass);

                // Off-loading either cargo or passengers counts as permission to off-load for the
                // mass check.
                var allowOffLoad = flightSpec.AllowCargoOffLoad || flightSpec.AllowPaxOffLoad;

                // LoadType is the string set earlier, "1" when no load type is selected; only "1",
                // "2" and "3" add fields here.
                switch (retval.LoadType)
                {
                    case "1":
                        {
                            // The maximum zero fuel mass check runs for non-auto-dispatch uploads
                            // when neither max cargo nor off-loading is requested. For
                            // auto-dispatch it runs whenever off-loading is not allowed, whatever
                            // the max cargo flag. Example: auto-dispatch with max cargo set and no
                            // off-load is checked, while a manual upload with max cargo set is
                            // not.
                            if ((!flightSpec.ShouldCarryMaxCargo && !allowOffLoad && !flightSpec.CalcUploadType.Equals(PPSCalcUploadType.AutoDispatch)) || (flightSpec.CalcUploadType.Equals(PPSCalcUploadType.AutoDispatch) && !allowOffLoad))
                            {
                                var mzf = flightSpec.AircraftState.Aircraft.Type.MaxZeroFuelMass;

                                // Exceeding the limit aborts the whole build with a plain
                                // Exception; an equal mass passes, because only BiggerThan fails
                                // it.
                                if (zeroFuelMass.BiggerThan(mzf))
                                {
                                    throw new Exception("Input data for PPS calculation is not valid: Aircraft masses not within Limits!"); ;
                                }
                            }

                            // Passenger count and weight come from the passenger compartments,
                            // while the luggage total comes from the cargo compartments; all
                            // masses are in pounds.
                            retval.TotalPAX = flightSpec.AircraftState.Structure.PaxCompartmentList.TotalNumberOfPax().ToString();
                            retval.TotalPAXWeight = (flightSpec.AircraftState.Structure.PaxCompartmentList as EPaxCompartmentList).TotalWeight.In<Pound>().ToString();
                            retval.TotalLuggage = (flightSpec.AircraftState.Structure.CargoCompartmentList.TotalCargoLuggageWeight()).In<Pound>().ToString();
                            break;
                        }

                    case "2":
                        {
                            // Types 2 and 3 are handled identically. The whole payload is written
                            // as both cargo distribution and total luggage in pounds, passenger
                            // distribution and weight are zero with pax type string "0A", and only
                            // the passenger count comes from the specification.
                            retval.CargoMassDistr = flightSpec.PayLoad.In<Pound>().ToString();
                            retval.TotalLuggage = flightSpec.PayLoad.In<Pound>().ToString();
                            retval.PaxDistr = "0";
                            retval.PaxMassDistr = "0";
                            retval.PaxTypeString = "0A";
                            retval.TotalPAXWeight = "0";
                            retval.TotalPAX = flightSpec.TotalPax.ToString();
                            break;
                        }

                    case "3":
                        {
                            retval.CargoMassDistr = flightSpec.PayLoad.In<Pound>().ToString();
                            retval.TotalLuggage = flightSpec.PayLoad.In<Pound>().ToString();
                            retval.PaxDistr = "0";
                            retval.PaxMassDistr = "0";
                            retval.PaxTypeString = "0A";
                            retval.TotalPAXWeight = "0";
                            retval.TotalPAX = flightSpec.TotalPax.ToString();
                            break;
                        }

                    default:
                        {
                            break;
                        }
                }

                // The structure comes from the aircraft state captured at the start, the same
                // object as flightSpec.AircraftState. It feeds the passenger breakdown, crew and
                // actual fuel.
                var structure = ast.Structure as EStructure;
                // The per-type passenger breakdown is written only for individual passenger
                // loading, load type "1".
                if (retval.LoadType == "1")
                {
                    retval.NumberOfMales = structure.PaxCompartmentList.TotalNumberOf(PaxTypes.Male).ToString();
                    retval.NumberOfFemales = structure.PaxCompartmentList.TotalNumberOf(PaxTypes.Female).ToString();
                    retval.NumberOfChildren = structure.PaxCompartmentList.TotalNumberOf(PaxTypes.Child).ToString();
                    retval.NumberOfInfants = structure.PaxCompartmentList.TotalNumberOf(PaxTypes.Infant).ToString();
                }

                GetFLTFileCrew(flightSpec, structure, retval);
                // Actual fuel is the total of all fuel tanks, in pounds.
                retval.ActualFuel = structure.FuelTankList.TotalFuelWeight().In<Pound>().ToString();
            }
            retval.AutoManual = flightSpec.AutoManual.ToString();
            retval.UniqueId = flightSpec.UniqueId.ToString();
            retval.SchGuid = flightSpec.SchGuid.ToString();
            retval.Gufi = flightSpec.Gufi.ToString();
            if (!string.IsNullOrEmpty(flightSpec.ExternalFlightId))
            {
                retval.ExternalFlightId = flightSpec.ExternalFlightId;
            }

            // Each pass-through item becomes "PT-key;value", so key Gate with value 12 gives
            // "PT-Gate;12". The list stays unset when there are no items.
            if (flightSpec.PassThroughDataList != null && flightSpec.PassThroughDataList.Any())
            {
                retval.PassThroughDataList = new List<string>();
                foreach (var item in flightSpec.PassThroughDataList)
                {
                    var pteKey = string.Format("PT-{0}", item.KeyName);
                    retval.PassThroughDataList.Add(string.Format("{0};{1}", pteKey, item.Value));
                }
            }

            // Zero or negative schedule ids are treated as unset.
            if (flightSpec.ScheduleFlightId > 0)
            {
                retval.ScheduleFlightId = flightSpec.ScheduleFlightId.ToString();
            }

            // ATC equipment and SSR come from the aircraft of the state, not from
            // flightSpec.Aircraft.
            retval.ATCEquipment = ast.Aircraft.ATCInfo.Equipment;
            retval.ATCSSR = ast.Aircraft.ATCInfo.SSR;
            retval.ATCTypeOfFlight = flightSpec.ATCTypeOfFlight.ShortDescription;
            retval.IncludeSIDSTARInATCRoute = flightSpec.IncludeSIDSTARInATCRoute;
            retval.IncludeSIDInATCRoute = flightSpec.IncludeSIDInATCRoute;
            retval.IncludeSTARInATCRoute = flightSpec.IncludeSTARInATCRoute;

            // Flight rules default to the specification's and are replaced by the route's when the
            // route carries its own.
            retval.ATCFlightRules = flightSpec.FlightRules.ShortName;

            if(route != null && route.FlightRules != null)
            {
                retval.ATCFlightRules = route.FlightRules.ShortName;
            }

            // A defined next-leg fuel policy and company fuel exclude each other: company fuel is
            // written only when the next-leg policy is NotDefined.
            if (flightSpec.NextLegFuelPolicy != NextLegFuelPolicySettings.NotDefined)
            {
                retval.NextLegFuelPolicy = flightSpec.NextLegFuelPolicy.ToString();
            }
            else if (flightSpec.CompanyFuel != null)
            {
                retval.CompanyFuel = flightSpec.CompanyFuel.In<Pound>().ToString();
            }
            // Next-leg minimum required fuel and actual fuel are each written in pounds, only when
            // present.
            if (flightSpec.NextLegSpecification != null)
            {
                if (flightSpec.NextLegSpecification.NextLegDestMinReqFuel != null)
                {
                    retval.NextLegMinReqFuel = flightSpec.NextLegSpecification.NextLegDestMinReqFuel.In<Pound>().ToString();
                }
                if (flightSpec.NextLegSpecification.NextLegDestActFuel != null)
                {
                    retval.NextLegActFuel = flightSpec.NextLegSpecification.NextLegDestActFuel.In<Pound>().ToString();
                }
            }
            if (flightSpec.FuelPolicy != null)
            {
                // The policy code is the numeric value of the policy type. The time value is
                // cleared first and set only for a non-empty value other than "0000", with a plus
                // after the hours, so "0130" becomes "01+30".
                retval.FuelPolicyCode = ((int)flightSpec.FuelPolicy.PolicyType).ToString();
                retval.FuelPolicyValueTime = null;
                if (!string.IsNullOrEmpty(flightSpec.FuelPolicy.PolicyValueTime) && !flightSpec.FuelPolicy.PolicyValueTime.Equals("0000"))
                {
                    retval.FuelPolicyValueTime = flightSpec.FuelPolicy.PolicyValueTime.Insert(2, "+");
                }
                // Only value and relative policies are supported. A value policy sends its mass, a
                // relative policy sends its upper bound and offset, and any other type aborts the
                // build with PPSFlightCalculatorAdapterException.
                if (flightSpec.FuelPolicy is EValueFuelPolicy)
                {
                    EValueFuelPolicy ev = (EValueFuelPolicy)flightSpec.FuelPolicy;
                    if (ev.Value != null)
                    {
                        retval.FuelPolicyValue = ev.Value.In<Pound>().ToString();
                    }
                }
                else if (flightSpec.FuelPolicy is ERelativeFuelPolicy)
                {
                    ERelativeFuelPolicy er = (ERelativeFuelPolicy)flightSpec.FuelPolicy;
                    if (er != null)
                    {
                        if (er.UpperBound != null)
                        {
                            retval.ExtraFuelUpperBound = er.UpperBound.In<Pound>().ToString();
                        }
                        if (er.OffSet != null)
                        {
                            retval.FuelPolicyValue = er.OffSet.In<Pound>().ToString();
                        }
                    }
                }
                else
                {
                    throw new PPSFlightCalculatorAdapterException("Unsupported fuel policy type");
                }

                // The sign is stripped from a negative policy value, so "-500" is sent as "500";
                // ExtraFuelUpperBound is not touched by this step.
                if (retval.FuelPolicyValue != null && retval.FuelPolicyValue.StartsWith("-"))
                {
                    retval.FuelPolicyValue = retval.FuelPolicyValue.Substring(1, retval.FuelPolicyValue.Length - 1);
                }
            }
            if (flightSpec.BallastFuel != null)
            {
                retval.BallastFuel = flightSpec.BallastFuel.In<Pound>().ToString();
            }
            // RCF flags are sent as "1" or "0". The RCF airport is an empty string unless RCF is
            // on and both the airport and its identifier exist.
            retval.IsRCFFlight = flightSpec.IsReducedContingencyFuel ? "1" : "0";
            retval.RCFAirport = flightSpec.IsReducedContingencyFuel ? flightSpec.RCFAirport == null || flightSpec.RCFAirport.Identifier == null ? "" : flightSpec.RCFAirport.Identifier : "";
            retval.IsERAFlight = GetIsERAFlight(flightSpec) ? "1" : "0";
            retval.ERAAirport = GetERAAirport(flightSpec);
            // Missing contingency or RCF settings leave these percentage fields null through the
            // null-conditional access, and the matching required flags become false.
            retval.ContingencyFuelDepDest = flightSpec.ContingencyFuelSettings?.ContingencyFuelDepDestPercentage.ToString();
            retval.ContingencyFuelDepDestIfERAEnabled = flightSpec.ContingencyFuelSettings?.ContingencyFuelDepDestIfERAEnabledPercentage.ToString();
            retval.ContingencyFuelDESTALTN = flightSpec.ContingencyFuelSettings?.ContingencyFuelDestAltPercentage.ToString();
            // An ERA airport requirement is reported only when a contingency specification exists
            // as well as the settings.
            retval.IsERAAirportRequired = flightSpec.ContigencySpecification != null && flightSpec.ContingencyFuelSettings != null && flightSpec.ContingencyFuelSettings.IsERAAirportRequired;
            retval.RCFFuelDPDest = flightSpec.RcfSettings?.RCFFuelDPDestPercentage.ToString();
            retval.RCFFuelDepRCFDest2 = flightSpec.RcfSettings?.RCFFuelDepRCFDest2Percentage.ToString();
            retval.RCFFuelDepDest2IfERAEnabled = flightSpec.RcfSettings?.RCFFuelDepDest2IfERAEnabledPercentage.ToString();
            retval.RCFFuelDEST2ALTN = flightSpec.RcfSettings?.RCFFuelDEST2ALTNPercentage.ToString();
            retval.IsRCFERAAirportRequired = flightSpec.RcfSettings != null && flightSpec.RcfSettings.IsERAAirportRequired;

            // EROPS and IsEropsEtops start equal, but the closing switch resets EROPS to "0" for
            // route comparisons and PDP point candidates, while IsEropsEtops keeps the
            // specification's value.
            retval.EROPS = flightSpec.IsExOPSFlight ? "1" : "0";
            
            retval.IsEropsEtops = flightSpec.IsExOPSFlight ? "1" : "0";
            if (flightSpec.IsExOPSFlight)
            {
                if(flightSpec.ExOPSAirportList != null)
                {
                    // Identifiers are concatenated with no separator, so airports AAAA and BBBB
                    // give "AAAABBBB".
                    flightSpec.ExOPSAirportList.ForEach(a => retval.EtopsAlternates += a.Identifier);
                    List<PPSFLTAirport> eadAirports = flightSpec.ExOPSAirportList.Select(airport => GetFLTAirport(airport)).ToList();

                    retval.ExOPSAirportList = eadAirports;

                    // Circles are built per ETOPS airport: the custom circle and every structural
                    // circle flagged ShowOnCB are repeated for each airport. With three airports,
                    // a shown custom circle and two shown structural circles, the list holds nine
                    // entries.
                    List<PPSFLTETOPSCircle> etopsCirclesList = new List<PPSFLTETOPSCircle>();
                    if(flightSpec.ExOPSAirportList.Count > 0)
                    {
                        foreach(IAirport airport in flightSpec.ExOPSAirportList)
                        {
                            string airportICAOString = airport.Identifier;

                            if(flightSpec.ETOPSCircleCustom != null && flightSpec.ETOPSCircleCustom.ShowOnCB)
                            {
                                // Distances are converted to nautical miles and truncated to whole
                                // numbers, with "0" for a missing distance. Times become whole
                                // minutes, so 1 h 30 min 45 s is sent as "90".
                                string flightDistanceString = flightSpec.ETOPSCircleCustom.FlightDistance == null ? "0" : ((int)flightSpec.ETOPSCircleCustom.FlightDistance.In(new  Utility.ASUnits.Length.NauticalMile(), -1)).ToString(CultureInfo.InvariantCulture);
                                
                                TimeSpan flightTimeSpan = flightSpec.ETOPSCircleCustom.FlightTime;
                                string flightTimeInMinutesString = ((int)flightSpec.ETOPSCircleCustom.FlightTime.TotalMinutes).ToString(CultureInfo.InvariantCulture);

                                PPSFLTETOPSCircle pPSFLTETOPSCircle = new PPSFLTETOPSCircle()
                                {
                                    AirportICAOCode = airportICAOString,
                                    TypeOfCircle = flightSpec.ETOPSCircleCustom.TypeOfCircle.ToString(),
                                    FlightDistance  = flightDistanceString,
                                    FlightTime = flightTimeInMinutesString
                                };

                                etopsCirclesList.Add(pPSFLTETOPSCircle);
                            }

                            if (flightSpec.ETOPSCirclesStructual != null && flightSpec.ETOPSCirclesStructual.Count > 0)
                            {
                                foreach (int structualKey in flightSpec.ETOPSCirclesStructual.Keys)
                                {
                                    IEETOPSCircle currentStructualETOPSCircle = flightSpec.ETOPSCirclesStructual[structualKey];

                                    // Structural circle entries that are null or not flagged
                                    // ShowOnCB are skipped for every airport.
                                    if(currentStructualETOPSCircle != null && currentStructualETOPSCircle.ShowOnCB)
                                    {
                                        string flightDistanceString = currentStructualETOPSCircle.FlightDistance == null ? "0" : ((int)currentStructualETOPSCircle.FlightDistance.In(new Utility.ASUnits.Length.NauticalMile(), -1)).ToString(CultureInfo.InvariantCulture);
                                        TimeSpan flightTimeSpan = currentStructualETOPSCircle.FlightTime;
                                        string flightTimeInMinutesString = ((int)currentStructualETOPSCircle.FlightTime.TotalMinutes).ToString(CultureInfo.InvariantCulture);

                                        PPSFLTETOPSCircle pPSFLTETOPSCircle = new PPSFLTETOPSCircle()
                                        {
                                            AirportICAOCode = airportICAOString,
                                            TypeOfCircle = currentStructualETOPSCircle.TypeOfCircle.ToString(),
                                            FlightDistance = flightDistanceString,
                                            FlightTime = flightTimeInMinutesString
                                        };

                                        etopsCirclesList.Add(pPSFLTETOPSCircle);
                                    }
                                }
                            }
                        }
                    }

                    // The circle list is set only when the airport list exists; a null list leaves
                    // ETOPSCirclesList unset, though ETOPS minutes and miles are still written
                    // below.
                    retval.ETOPSCirclesList = etopsCirclesList;
                }

                retval.EtopsMinutes = ((int)flightSpec.ETOPSFlightTime.TotalMinutes).ToString(CultureInfo.InvariantCulture);
                // The ETOPS distance uses the same truncating nautical-mile conversion, with "0"
                // when it is missing.
                retval.EtopsMiles = flightSpec.ETOPSFlightDistance == null ? "0" : ((int)(flightSpec.ETOPSFlightDistance.In(new Utility.ASUnits.Length.NauticalMile(), -1))).ToString(CultureInfo.InvariantCulture);
            }
            retval.IcingPercentage = flightSpec.IcingPercentage.ToString();

            // Each standard alternate is converted through its AlternateAirport; an empty or
            // missing list leaves the file list unset.
            if (flightSpec.StandardAlternateAirportList != null && flightSpec.StandardAlternateAirportList.Any())
            {
                List<PPSFLTAirport> pAirports = flightSpec.StandardAlternateAirportList.Select(standardAlternate => GetFLTAirport(standardAlternate.AlternateAirport)).ToList();

                retval.StandardAlternateAirportList = pAirports;
            }

            if (flightSpec.StandardAlternateATCRouteList != null && flightSpec.StandardAlternateATCRouteList.Any())
            {
                List<PPSFLTATCRoute> pRoutes = flightSpec.StandardAlternateATCRouteList.Select(ATCRoute => GetFLTATCRoute(ATCRoute)).ToList();

                retval.StandardAlternateATCRouteList = pRoutes;
            }

            // The specification's AdequateAirportList is rebuilt from scratch here, so this call
            // changes the input specification. The steps below keep it in step with
            // retval.AvailableAdequateAirportList.
            flightSpec.AdequateAirportList = new List<IAirport>();

            // A user-defined adequate list takes priority over the available list, and in that
            // case filtering follows only the account feature flag.
            if (flightSpec.UserDefinedAdequateAirportList != null && flightSpec.UserDefinedAdequateAirportList.Any())
            {
                List<PPSFLTAirport> eadAirports = flightSpec.UserDefinedAdequateAirportList.Select(airport => GetFLTAirport(airport)).ToList();

                retval.AvailableAdequateAirportList = eadAirports;

                flightSpec.AdequateAirportList = flightSpec.UserDefinedAdequateAirportList.Select(airport => airport).ToList(); ;

                retval.AllowFilterAdequateAirports = ConfigurationHelper.GetConfiguration(flightSpec.User).Features.ShouldAllowFilterAdequatesBool;
            }
            else
            {
                if (flightSpec.AvailableAdequateAirportList != null && flightSpec.AvailableAdequateAirportList.Any())
                {
                    List<PPSFLTAirport> pFLTAirports = flightSpec.AvailableAdequateAirportList.Select(airport => GetFLTAirport(airport)).ToList();

                    retval.AvailableAdequateAirportList = pFLTAirports;

                    flightSpec.AdequateAirportList = flightSpec.AvailableAdequateAirportList.Select(airport => airport).ToList(); ;
                }

                // Filtering is allowed when the available list was not user defined; otherwise the
                // feature flag decides. The expression therefore equals "not user defined, or flag
                // set".
                retval.AllowFilterAdequateAirports = !flightSpec.IsAvailableAdequateAirportListUserDefined || (flightSpec.IsAvailableAdequateAirportListUserDefined && ConfigurationHelper.GetConfiguration(flightSpec.User).Features.ShouldAllowFilterAdequatesBool);
            }

            // When the feature is on, ETOPS airports are appended to both the file list and the
            // specification list, skipping any whose identifier is already present. An absent file
            // list is first created empty so the append has something to extend.
            if (retval.ExOPSAirportList != null && retval.ExOPSAirportList.Any() && ConfigurationHelper.GetConfiguration(flightSpec.User).Features.ShouldAddETOPSAirportsAsAdequatesBool)
            {
                if(retval.AvailableAdequateAirportList == null)
                {
                    retval.AvailableAdequateAirportList = new List<PPSFLTAirport>();
                }

                List<PPSFLTAirport> adequates = retval.AvailableAdequateAirportList.ToList();
                adequates.AddRange(retval.ExOPSAirportList.Where(e => adequates.All(a => a.Identifier != e.Identifier)));
                retval.AvailableAdequateAirportList = adequates;

                var adequateList = flightSpec.AdequateAirportList.ToList();
                adequateList.AddRange(flightSpec.ExOPSAirportList.Where(e => adequateList.All(a => a.Identifier != e.Identifier)));

                flightSpec.AdequateAirportList = adequateList;
            }

            // The departure airport is added as an adequate when the feature is on and no entry
            // has its identifier. The specification list is extended only when the file list was,
            // so both stay aligned.
            if (flightSpec.DepartureAirport != null && ConfigurationHelper.GetConfiguration(flightSpec.User).Features.ShouldAddADEPAirportAsAdequateBool)
            {
                if(retval.AvailableAdequateAirportList == null)
                {
                    retval.AvailableAdequateAirportList = new List<PPSFLTAirport>();
                }

                List<PPSFLTAirport> list1 = retval.AvailableAdequateAirportList.ToList();
                if(!list1.Any(a => a.Identifier == flightSpec.DepartureAirport.Identifier))
                {
                    list1.Add(GetFLTAirport(flightSpec.DepartureAirport));
                    retval.AvailableAdequateAirportList = list1;

                    var list2 = flightSpec.AdequateAirportList.ToList();
                    list2.Add(flightSpec.DepartureAirport);

                    flightSpec.AdequateAirportList = list2;
                }
            }

            // Same rule for the destination airport. It runs after the departure check, so an
            // airport that is both departure and destination is added once.
            if (flightSpec.DestinationAirport != null && ConfigurationHelper.GetConfiguration(flightSpec.User).Features.ShouldAddDESTAirportAsAdequateBool)
            {
                if (retval.AvailableAdequateAirportList == null)
                {
                    retval.AvailableAdequateAirportList = new List<PPSFLTAirport>();
                }

                List<PPSFLTAirport> list1 = retval.AvailableAdequateAirportList.ToList();
                if (!list1.Any(a => a.Identifier == flightSpec.DestinationAirport.Identifier))
                {
                    list1.Add(GetFLTAirport(flightSpec.DestinationAirport));
                    retval.AvailableAdequateAirportList = list1;

                    var list2 = flightSpec.AdequateAirportList.ToList();
                    list2.Add(flightSpec.DestinationAirport);

                    flightSpec.AdequateAirportList = list2;
                }
            }

            // Driftdown airports are converted only when the list has entries.
            if (flightSpec.DriftdownAirportList != null && flightSpec.DriftdownAirportList.Any())
            {
                List<PPSFLTAirport> pFLTAirports = flightSpec.DriftdownAirportList.Select(airport => GetFLTAirport(airport)).ToList();

                retval.DriftdownAirportList = pFLTAirports;
            }

            // RCF leg data is built only for Main with reduced contingency fuel. The complete path
            // to the second destination is the primary route merged with the RCF route at the RCF
            // waypoint, and DistRCFDest2 is measured from that waypoint along the merged path.
            if (flightCalculationType == EFlightCalculationType.Main && flightSpec.IsReducedContingencyFuel)
            {
                retval.RCFWaypoint = flightSpec.RCFWaypoint;
                // The cast to EFlightRoute is applied before the null-conditional, so a null RCF
                // route gives a null RCFRoute string.
                retval.RCFRoute = ((EFlightRoute)flightSpec.RCFRoute)?.ATCRoute;
                List<FLTRoutePoint> wypRCFDest2 = GetWaypointListFromATCRoute(flightSpec.RCFRoute, flightSpec.DepartureTime, flightSpec.User, true).ToList();
                retval.ATCWaypointListRCFDest2 = wypRCFDest2;
                List<FLTRoutePoint> primaryRoute = GetCompleteRoutePathFromATCRoute(flightSpec.FlightRoute, flightSpec.DepartureTime, flightSpec.User, false).ToList();
                List<FLTRoutePoint> rcfRoute = GetCompleteRoutePathFromATCRoute(flightSpec.RCFRoute, flightSpec.DepartureTime, flightSpec.User, true).ToList();
                List<FLTRoutePoint> completeRoutePathRCFDest2 = MergeRoutePaths(primaryRoute, rcfRoute, retval.RCFWaypoint);
                retval.CompleteRoutePathRCFDest2 = completeRoutePathRCFDest2;
                retval.DistRCFDest2 = GetWaypointListDistanceFromWaypoint(completeRoutePathRCFDest2, flightSpec.RCFWaypoint).ToString(CultureInfo.InvariantCulture);
                // The RCF alternate's route and distance are added only when an RCF alternate
                // exists, and its distance covers the whole alternate path.
                if(flightSpec.RCFAlternate != null)
                {
                    retval.RCFALT = flightSpec.RCFAlternate?.Identifier;
                    retval.RCFALTRoute = flightSpec.RCFALTRoute?.ATCRoute;
                    List<FLTRoutePoint> wypRCFDest2Alt = GetWaypointListFromATCRoute(flightSpec.RCFALTRoute, flightSpec.DepartureTime, flightSpec.User, false).ToList();
                    retval.ATCWaypointListRCFDest2Alt = wypRCFDest2Alt;
                    List<FLTRoutePoint> completeRoutePathRCFDest2Alt = GetCompleteRoutePathFromATCRoute(flightSpec.RCFALTRoute, flightSpec.DepartureTime, flightSpec.User, false).ToList();
                    retval.CompleteRoutePathRCFDest2Alt = completeRoutePathRCFDest2Alt;
                    retval.DistRCFDest2Alt = GetWaypointListDistance(completeRoutePathRCFDest2Alt).ToString(CultureInfo.InvariantCulture);
                }
            }
            // Wind type defaults to "1" when none is selected. A wind value is sent only for a
            // fixed-component wind type, otherwise "0".
            retval.WindType = flightSpec.SelectedWindType == null ? "1" : flightSpec.SelectedWindType.TypeId.ToString();
            retval.WindTypeValue = flightSpec.SelectedWindType is FixedComponentWindType ? flightSpec.SelectedWindTypeValue.ToString() : "0";
            // Customised historical winds also carry their months, in the format the wind type
            // provides, and the probability with a dot separator.
            if (flightSpec.SelectedWindType is CustomizedHistoricalWindType)
            {
                var chw = (CustomizedHistoricalWindType)flightSpec.SelectedWindType;
                retval.WindMonth = chw.IncludedMonthsFLTFormatted;
                retval.WindProb = chw.Probability.ToString(System.Globalization.CultureInfo.InvariantCulture);
            }
            // This runs for every calculation type, so the takeoff alternate identifier also
            // reaches types that skipped the alternate block above.
            if (flightSpec.DALT != null)
            {
                retval.TakeOffAlternate = flightSpec.DALT.Identifier;
            }
            // SID, STAR and approach are derived from the route and the departure time, so a null
            // route leaves all three unset.
            if (route != null)
            {
                FLTSIDSTARRouteData sidrestarrest = GetFLTSIDSTARRouteData(route, flightSpec.DepartureTime);
                //SidStarRoute
                UpdateFLTFileSID(retval, sidrestarrest);
                UpdateFLTFileSTAR(retval, sidrestarrest);
                UpdateFLTFileApproach(retval, sidrestarrest);
            }
            retval.AllowCargoOffLoad = flightSpec.AllowCargoOffLoad;
            // Placeholders are appended to the clone rather than to flightSpec.ATCItem18, and the
            // result is flattened to text for ATCOtherInfo.
            IEFlightATCItem18 aiLocal = flightSpec.ATCItem18.Clone();
            if (flightSpec.IncludeEETInATCRemarks && route != null)
            {
                // The EET placeholder needs a route, while the TOW placeholder needs only its
                // flag. Both are appended before the remarks are turned into text.
                aiLocal.Append("EET/%EET_PLACEHOLDER%", true, true);
            }
            if (flightSpec.InsertTOW_PLACEHOLDERInATCRemarks)
            {
                aiLocal.Append("%TOW_PLACEHOLDER%", true, true);
            }
            retval.ATCOtherInfo = aiLocal.ToString();
            retval.ATCDispatcherOtherInfoItem18 = flightSpec.ATCDispatcherOtherInfoItem18;
            retval.ZZZZAsDep = flightSpec.ShouldZZZZBeUsedAsDepartureAirportDesignator;
            retval.ZZZZAsDest = flightSpec.ShouldZZZZBeUsedAsDestinationAirportDesignator;

            // The first stay item fills the single STAY fields, and every item is also listed in
            // Stay. Durations use the TimeSpan "hhmm" pattern, so 1 h 45 min gives "0145". A
            // missing duration, fuel or information gives an empty string; in the list, a missing
            // duration becomes zero and missing fuel 0 lb.
            if (route != null && route.ATCStayItems != null && route.ATCStayItems.Any())
            {
                EStay sti = route.ATCStayItems.FirstOrDefault();
                retval.STAYTime = sti.Duration.HasValue ? sti.Duration.Value.ToString("hhmm") : string.Empty;
                retval.STAYFuel = sti.Fuel != null ? sti.Fuel.In<Pound>().ToString() : string.Empty;
                retval.STAYInfo = sti.Information ?? string.Empty;
                retval.Stay = route.ATCStayItems.ConvertAll(s => new FLTStayInfo()
                {
                    Identifier = s.ShortStayString,
                    Duration = s.Duration ?? TimeSpan.Zero,
                    Fuel = s.Fuel?.In<Pound>() ?? 0
                });
            }

            retval.UseSpecifiedATCRoutingForFiling = flightSpec.UseSpecifiedATCRoutingForFiling;
            retval.DisableFuelChecks = flightSpec.DisableFuelChecks;
            retval.FuelCheckAtLeastEvery = flightSpec.FuelCheckAtLeastEvery;

            // Null next-leg entries are skipped. Each remaining entry is cast to string, so a
            // non-string entry throws InvalidCastException.
            if (flightSpec.NextLegSpecification != null && flightSpec.NextLegSpecification.NextLegData != null)
            {
                List<PPSFLTNextLeg> flightNextLegList = new List<PPSFLTNextLeg>();
                foreach (object strObj in flightSpec.NextLegSpecification.NextLegData)
                {
                    if (strObj != null)
                    {
                        flightNextLegList.Add(new PPSFLTNextLeg((string)strObj));
                    }
                }
                retval.FLTNextLegList = flightNextLegList;
                retval.NextLegsFormat = flightSpec.NextLegSpecification.NextLegDataFormat.ToString();
            }

            retval.DisableFLOMTable = flightSpec.DisableFLOMTableCalculation;
            retval.DisableOverflightCostCalculation = flightSpec.DisableOverflightCostCalculation;
            retval.DisableAdequateAirportSearch = flightSpec.DisableAdequateAirportSearch;
            retval.DisableETPPoints = flightSpec.DisableETPPoints;
            retval.DisableETOPS_E_ENT_E_EXT = flightSpec.DisableETOPS_E_ENT_E_EXT;
            retval.UseALT2AsInfoOnly = flightSpec.ShouldAlternate2BeUsedAsInfoOnly;
            retval.UseIsolatedAerodromeProcedure = flightSpec.ShouldUseIsolatedAerodromeProcedure;
            // The currency preference and FIR avoidance come from user and application settings,
            // not from the specification.
            retval.UseEuroAsDefaultCurrency = ASConfiguration.EApplication.GenericInstance.UserInstance(flightSpec.User).UserSettings.UseEuroAsDefaultCurrency;
            retval.NONJAR = flightSpec.UseNONJARCalculation;
            retval.AvoidFIR = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.AvoidFIR(flightSpec.User);
            retval.AllowUnderFuel = flightSpec.AllowUnderFuel;

            // Enabling optimisation here writes -1 as both level limits; the closing switch can
            // replace them with real limits or turn optimisation off.
            if (flightSpec.FlightLevelOptimizationSpecification != null)
            {
                retval.EnableFlightlevelOptimization = flightSpec.FlightLevelOptimizationSpecification.EnableFlightlevelOptimization;
                retval.OptimumFlightLevelMinimumFlightLevel = "-1";
                retval.OptimumFlightLevelMaximumFlightLevel = "-1";
            }

            // Speed deviation and dry empty arm use the invariant culture. The arm is rounded to
            // four decimals, and the dry empty mass to a whole number in the aircraft weight unit
            // chosen at the start.
            retval.AircraftSpeedDeviation = flightSpec.AircraftSpeedDeviation.ToString(System.Globalization.CultureInfo.InvariantCulture);
            retval.AircraftDryEmptyArm = Math.Round(flightSpec.AircraftState.DryEmptyArm, 4).ToString(System.Globalization.CultureInfo.InvariantCulture);
            retval.AircraftDryEmptyMass = flightSpec.AircraftState.DryEmptyMass != null ? Math.Round(flightSpec.AircraftState.DryEmptyMass.In(massUnit, -1)).ToString(System.Globalization.CultureInfo.InvariantCulture) : string.Empty;
            // Dry operating masses and the mass limits below are converted to pounds and written
            // with a dot separator; a missing value becomes an empty string.
            retval.DryOperatingMass = flightSpec.DryOperatingMass != null ? flightSpec.DryOperatingMass.In(new Pound(), -1).ToString(System.Globalization.CultureInfo.InvariantCulture) : string.Empty;
            retval.DryOperatingMassUserSpecified = flightSpec.DryOperatingMassUserSpecified != null ? flightSpec.DryOperatingMassUserSpecified.In(new Pound(), -1).ToString(System.Globalization.CultureInfo.InvariantCulture) : string.Empty;

            bool isArmSet = false;
            // The dry operating index reads crew and catering weights and arms from retval, so
            // this call must stay after the code above that writes load and crew data. When
            // isArmSet comes back false, both index fields are empty.
            double dryOperatingIndex = CalculateDryOperatingIndex(flightSpec, retval.CrewWeights, retval.CrewArms, retval.CateringWeight, retval.CateringArm, out isArmSet);
            // Both roundings use the N formats, which add group separators: 45.678 gives "45.68"
            // and "45.7", and 1234.5 gives "1,234.50" and "1,234.5".
            retval.DryOperatingIndexWithTwoDecimals = isArmSet ? Math.Round(dryOperatingIndex, 2).ToString("N2", CultureInfo.InvariantCulture) : string.Empty;
            retval.DryOperatingIndexWithOneDecimal = isArmSet ? Math.Round(dryOperatingIndex, 1).ToString("N1", CultureInfo.InvariantCulture) : string.Empty;

            retval.TakeOffMassLimit = flightSpec.TakeOffMassLimit != null ? flightSpec.TakeOffMassLimit.In(new Pound(), -1).ToString(System.Globalization.CultureInfo.InvariantCulture) : string.Empty;
            retval.TakeOffMassLimitStructural = flightSpec.TakeOffMassLimitStructural != null ? flightSpec.TakeOffMassLimitStructural.In(new Pound(), -1).ToString(System.Globalization.CultureInfo.InvariantCulture) : string.Empty;
            retval.TakeOffMassLimitUserSpecified = flightSpec.TakeOffMassLimitUserSpecified != null ? flightSpec.TakeOffMassLimitUserSpecified.In(new Pound(), -1).ToString(System.Globalization.CultureInfo.InvariantCulture) : string.Empty;
            retval.TakeOffMassLimitRunwayAnalysis = flightSpec.TakeOffMassLimitRunwayAnalysis != null ? flightSpec.TakeOffMassLimitRunwayAnalysis.In(new Pound(), -1).ToString(System.Globalization.CultureInfo.InvariantCulture) : string.Empty;
            // The driftdown limit field is filled from the enroute terrain analysis limit.
            retval.TakeOffMassLimitDriftdownAnalysis = flightSpec.TakeOffMassLimitEnrouteTerrainAnalysis != null ? flightSpec.TakeOffMassLimitEnrouteTerrainAnalysis.In(new Pound(), -1).ToString(System.Globalization.CultureInfo.InvariantCulture) : string.Empty;

            retval.LandingMassLimit = flightSpec.LandingMassLimit != null ? flightSpec.LandingMassLimit.In(new Pound(), -1).ToString(System.Globalization.CultureInfo.InvariantCulture) : string.Empty;
            retval.LandingMassLimitUserSpecified = flightSpec.LandingMassLimitUserSpecified != null ? flightSpec.LandingMassLimitUserSpecified.In(new Pound(), -1).ToString(System.Globalization.CultureInfo.InvariantCulture) : string.Empty;
            retval.LandingMassLimitRunwayAnalysis = flightSpec.LandingMassLimitRunwayAnalysis != null ? flightSpec.LandingMassLimitRunwayAnalysis.In(new Pound(), -1).ToString(System.Globalization.CultureInfo.InvariantCulture) : string.Empty;

            retval.Freetext1 = flightSpec.OfpFreeTextPart1;
            retval.Freetext2 = flightSpec.OfpFreeTextPart2;
            retval.Freetext3 = flightSpec.OfpFreeTextPart3;

            // AFTN addresses are sent only when user-specified, and the deselected ones are
            // derived from the same object.
            if (flightSpec.UserSpecifiedAFTNAdresses != null)
            {
                retval.AFTNAddresses = flightSpec.UserSpecifiedAFTNAdresses.ToString();
                retval.DeselectedAFTNAddresses = GetDeselectedAFTNAddresses(flightSpec.UserSpecifiedAFTNAdresses);
            }
            if (!String.IsNullOrEmpty(flightSpec.RWATLR))
            {
                retval.RWATLR = flightSpec.RWATLR;
            }
            // Originator and code prefix both come from the user's current account.
            retval.ORIG = flightSpec.User.CurrentAccount.Name;
            retval.CodePrfx = flightSpec.User.CurrentAccount.ICAO_ID;

            // Only DPP contingency specifications add the percentage to the DPP alternate.
            if (flightSpec.ContigencySpecification is EDPPContigencyFuelSpecification)
            {
                EDPPContigencyFuelSpecification contigencySpec = (EDPPContigencyFuelSpecification)flightSpec.ContigencySpecification;
                retval.ContingencyPercentageToDPPAlternate = contigencySpec.ContigencyPercentageToDPPAlternate.ToString();
            }
            // The report object itself is read without a check, so EnrouteTerrainAnalysisReport
            // must be non-null; an empty report text leaves Driftdown unset.
            if (!string.IsNullOrEmpty(flightSpec.EnrouteTerrainAnalysisReport.Report))
            {
                retval.Driftdown = flightSpec.EnrouteTerrainAnalysisReport.Report;
            }

            retval.ForceTOCTOD = flightSpec.ForceTOCTOD;
            // For RCF flights, the aircraft's RCF top and end templates replace the normal ones,
            // but only when they have at least one line. Otherwise the normal templates are used,
            // and a null template stays null.
            retval.TopText = (flightSpecfication.IsReducedContingencyFuel && flightSpec.Aircraft.TemplateRcfTopText != null && flightSpec.Aircraft.TemplateRcfTopText.Any()) ? flightSpec.Aircraft.TemplateRcfTopText.ToList() : flightSpec.Aircraft.TemplateTopText?.ToList();
            retval.NavText = flightSpec.Aircraft.TemplateNavText?.ToList();
            retval.EndText = (flightSpecfication.IsReducedContingencyFuel && flightSpec.Aircraft.TemplateRcfEndText != null && flightSpec.Aircraft.TemplateRcfEndText.Any()) ? flightSpec.Aircraft.TemplateRcfEndText?.ToList() : flightSpec.Aircraft.TemplateEndText?.ToList();
            // Star codes are replaced only after the template is chosen, so RCF and normal
            // templates get the same substitution; the navigation text is not passed through it.
            retval.TopText = StarCodeHandler.ReplaceStarCodes(retval.TopText, flightSpec);
            retval.EndText = StarCodeHandler.ReplaceStarCodes(retval.EndText, flightSpec);
            // Airport data is loaded for the user on every call.
            retval.AptDataList = LoadAptDataFromCSV(flightSpec.User);

            // The MEL fuel deviation is a whole percentage and stays 0 without an MEL
            // specification or value.
            var additionalFuelPercentageDeviation = 0;

            if (flightSpec.MelSpecification != null)
            {
                if (flightSpec.MelSpecification.EtopsMinutes != null)
                {
                    retval.MELEtopsMinDecrease = flightSpec.MelSpecification.EtopsMinutes.Value.ToString();
                }

                if (flightSpec.MelSpecification.MelLimitations != null && flightSpec.MelSpecification.MelLimitations.Any())
                {
                    // Remark lines are built from the MEL specification. Each limitation is also
                    // listed as "item;remarks;description;limitation", with "None" for an empty
                    // limitation.
                    retval.MELRemarkList = MMelManager.GetMelItems(flightSpec.MelSpecification);
                }

                if (flightSpec.MelSpecification.MelLimitations != null && flightSpec.MelSpecification.MelLimitations.Any())
                {
                    retval.MELItemNumberList = flightSpec.MelSpecification.MelLimitations.Select(x => string.Format("{0};{1};{2};{3}", x.MelItemNo, x.Remarks, x.Description, string.IsNullOrEmpty(x.Limitation)? "None" : x.Limitation)).ToList();
                }

                if (flightSpec.MelSpecification.AddFuelDeviation != null)
                {
                    if (flightSpec.MelSpecification.AddFuelDeviation.Value.HasValue)
                    {
                        additionalFuelPercentageDeviation = flightSpec.MelSpecification.AddFuelDeviation.Value.Value;
                    }
                }
            }

            // An empty or missing remark list is replaced by "NO MEL/CDL" wrapped at 60 characters
            // plus a blank line, so the file always carries at least one MEL line.
            if (retval.MELRemarkList == null || retval.MELRemarkList.Count == 0)
            {
                List<string> lines = new List<string>();
                lines.AddRange(MMelManager.WrapLines("NO MEL/CDL", 60));
                lines.Add(string.Empty);
                retval.MELRemarkList = lines;
            }

            // The percentages are combined by multiplying factors, not by adding them: MEL 5 and
            // aircraft 2 give 1.05 × 1.02 = 1.071, written as "7.1". All three values use one
            // decimal and a dot separator.
            var deviation1 = 1.0 + additionalFuelPercentageDeviation / 100d;
            var deviation2 = 1.0 + flightSpec.AircraftFuelBurnDeviation / 100d;
            var deviation3 = (deviation1 * deviation2 - 1.0) * 100;

            retval.FuelBurnDeviation = string.Format(CultureInfo.InvariantCulture, "{0:0.0}", deviation3);
            retval.AircraftFuelDevPct = string.Format(CultureInfo.InvariantCulture, "{0:0.0}", flightSpec.AircraftFuelBurnDeviation);
            retval.MELFuelDevPct = string.Format(CultureInfo.InvariantCulture, "{0:0.0}", additionalFuelPercentageDeviation);

            // Missing fuel statistics are written as a single space rather than an empty string,
            // and the fields stay unset when there is no statistic at all.
            if (flightSpec.FuelStatistic != null)
            {
                retval.FuelStatNoOfFlights = flightSpec.FuelStatistic.NumberOfFlights.HasValue ? flightSpec.FuelStatistic.NumberOfFlights.ToString() : " ";
                retval.FuelStat95Pct = flightSpec.FuelStatistic.StatisticPercent95.HasValue ? flightSpec.FuelStatistic.StatisticPercent95.ToString() : " ";
                retval.FuelStat99Pct = flightSpec.FuelStatistic.StatisticPercent99.HasValue ? flightSpec.FuelStatistic.StatisticPercent99.ToString() : " ";
                retval.FuelStatNotes = string.IsNullOrEmpty(flightSpec.FuelStatistic.Notes) ? " " : flightSpec.FuelStatistic.Notes;
            }

            // Calculation-type overrides come last, so they win over everything set above.
            switch (flightCalculationType)
            {
                // Route comparisons and PDP point candidates strip the file down: EROPS, adequate
                // search and ETP points are turned off, and optimisation is off unless re-enabled
                // below. The FLOM table is disabled for the simple comparison and the candidate,
                // but keeps its setting for the advanced comparison. Fuel checks are disabled for
                // both comparisons but not for the candidate, which instead forces TOC/TOD.
                case EFlightCalculationType.RouteCompareSimple:
                case EFlightCalculationType.RouteCompareAdvanced:
                case EFlightCalculationType.PDPPointCandidateCalculation:
                    retval.EROPS = "0";
                    retval.DisableFLOMTable = flightCalculationType == EFlightCalculationType.RouteCompareSimple || flightCalculationType == EFlightCalculationType.PDPPointCandidateCalculation;
                    retval.DisableAdequateAirportSearch = true;
                    if(flightCalculationType != EFlightCalculationType.PDPPointCandidateCalculation)
                    {
                        retval.DisableFuelChecks = true;
                    }
                    retval.DisableETPPoints = true;
                    retval.EnableFlightlevelOptimization = false;
                    if (flightCalculationType == EFlightCalculationType.PDPPointCandidateCalculation)
                    {
                        retval.ForceTOCTOD = true;
                    }
                    // When the route overrides levels, FL is recalculated from the route's level,
                    // departure and destination through MFlightLevelCalculator.
                    if (route != null && route.RouteFlightLevelOverrides)
                    {
                        retval.FL = MFlightLevelCalculator.CalculateFlightLevel(flightSpec, flightSpec.DepartureAirport, flightSpec.DestinationAirport, route.FlightLevel).ToString();
                    }
                    // With optimisation requested, the route limits are used as they stand unless
                    // both are set; then the maximum is recalculated and the minimum kept. If one
                    // limit is -1, both raw values are sent, for example "-1" and "250".
                    if (flightSpec.FlightLevelOptimizationSpecification?.EnableFlightlevelOptimization == true)
                    {
                        int maxFl = route.MaximumFlightLevel;
                        int minFl = route.MinimumFlightLevel;
                        if (route.MaximumFlightLevel > -1 && route.MinimumFlightLevel > -1)
                        {
                            maxFl = MFlightLevelCalculator.CalculateFlightLevel(flightSpec, flightSpec.DepartureAirport, flightSpec.DestinationAirport, route.MaximumFlightLevel);
                            minFl = route.MinimumFlightLevel;
                        }
                        retval.EnableFlightlevelOptimization = true;
                        retval.OptimumFlightLevelMaximumFlightLevel = maxFl.ToString();
                        retval.OptimumFlightLevelMinimumFlightLevel = minFl.ToString();
                    }
                    break;
                // Main, which includes dispatch and forced calculations, enables optimisation when
                // it is requested or when the ATC route contains F999 in any token except the
                // first. A route whose first token has no F999 but a later token does triggers it.
                // A route whose first token contains F999 does not, unless optimisation was
                // requested.
                case EFlightCalculationType.Main:
                    if (route != null && (flightSpec.FlightLevelOptimizationSpecification?.EnableFlightlevelOptimization == true || (route.ATCRoute.Split(' ').FirstOrDefault()?.Contains("F999") == false && route.ATCRoute.Contains("F999"))))
                    {
                        // Limits start at 0 and are calculated only when both route limits are
                        // set.
                        int maxFl = 0;
                        int minFl = 0;
                        if (route.MaximumFlightLevel > -1 && route.MinimumFlightLevel > -1)
                        {
                            maxFl = MFlightLevelCalculator.CalculateFlightLevel(flightSpec, flightSpec.DepartureAirport, flightSpec.DestinationAirport, route.MaximumFlightLevel);
                            minFl = route.MinimumFlightLevel;
                        }
                        // Company routes clamp the result into the route's own range, so a
                        // calculated maximum of 390 with a route maximum of 370 sends 370. When
                        // both route limits are -1, the initial maximum 0 exceeds -1 and becomes
                        // -1 while the minimum 0 stays, giving "-1" and "0".
                        if(route.RouteSource == ERouteSource.CompanyRouteSource)
                        {
                            if(maxFl > route.MaximumFlightLevel)
                            {
                                maxFl = route.MaximumFlightLevel;
                            }
                            if (minFl < route.MinimumFlightLevel)
                            {
                                minFl = route.MinimumFlightLevel;
                            }
                        }
                        retval.EnableFlightlevelOptimization = true;
                        retval.OptimumFlightLevelMaximumFlightLevel = maxFl.ToString();
                        retval.OptimumFlightLevelMinimumFlightLevel = minFl.ToString();
                    }
                    break;
            }
            // PDP data is sent only for Main when IsValidPDPFlight accepts the specification. The
            // point needs a non-empty identifier, while its position and route parts are each
            // optional.
            if(flightCalculationType == EFlightCalculationType.Main && IsValidPDPFlight(flightSpec))
            {
                retval.IsPDPFlight = true;
                if(flightSpec.PDPPoint != null && !string.IsNullOrEmpty(flightSpec.PDPPoint.Identifier))
                {
                    retval.PDPPoint = flightSpec.PDPPoint.Identifier;
                    retval.PDPRoutePointIndex = flightSpec.PDPPoint.RoutePointIndex.ToString(CultureInfo.InvariantCulture);

                    if(flightSpec.PDPPoint.Position != null)
                    {
                        retval.PDPPointLat = flightSpec.PDPPoint.Position.Latitude.ToString(CultureInfo.InvariantCulture);
                        retval.PDPPointLon = flightSpec.PDPPoint.Position.Longitude.ToString(CultureInfo.InvariantCulture);
                    }

                    // Route, waypoint and trip values are written only when the PDP route has both
                    // a fuel and a time package, with trip fuel in pounds and trip time in
                    // minutes.
                    if(flightSpec.PDPRoute != null && ((EFlightRoute)flightSpec.PDPRoute).PDPFuelPackage != null && ((EFlightRoute)flightSpec.PDPRoute).PDPTimePackage != null)
                    {
                        retval.PDPATCRoute = flightSpec.PDPRoute.GetOriginalATCRouteWithoutSIDSTAR();
                        var pdpRoutePoints = GetWaypointListFromPDPATCRoute(flightSpec.PDPRoute, flightSpec.DepartureTime, flightSpec.User);
                        retval.ATCWaypointListPDP = pdpRoutePoints.ToList();
                        var pdpCompleteRoutePath = GetCompleteRoutePathFromPDPATCRoute(flightSpec.PDPRoute, flightSpec.DepartureTime, flightSpec.User);
                        retval.CompleteRoutePathPDP = pdpCompleteRoutePath.ToList();
                        retval.PDPTripFuel = ((EFlightRoute)flightSpec.PDPRoute).PDPFuelPackage.TripFuel.In(new Pound(), -1).ToString(CultureInfo.InvariantCulture);
                        retval.PDPTripTime = ((EFlightRoute)flightSpec.PDPRoute).PDPTimePackage.TripTime.In(new SelnoTix.Utility.ASUnits.Time.Minute(), -1).ToString(CultureInfo.InvariantCulture);
                    }

                    if(flightSpec.PDPEnrouteAlternateAirport != null)
                    {
                        retval.PDPAlternate = flightSpec.PDPEnrouteAlternateAirport.Identifier;
                    }
                }
            }

            // A PDP baseline is always flagged as PDP, with forced TOC/TOD and without the
            // isolated aerodrome procedure, whatever IsValidPDPFlight says.
            if(flightCalculationType == EFlightCalculationType.PDPBaselineCalculation)
            {
                retval.IsPDPFlight = true;
                retval.ForceTOCTOD = true ;
                retval.UseIsolatedAerodromeProcedure = false;
            }
            // PDP point candidates are not flagged as PDP and may take their fuel check interval
            // from account features. They also replace the fuel policy set earlier with code 2 and
            // the route's baseline actual fuel in pounds.
            if(flightCalculationType == EFlightCalculationType.PDPPointCandidateCalculation)
            {
                retval.IsPDPFlight = false;
                string fuelCheck = ConfigurationHelper.GetConfiguration(flightSpec.User).Features.SelectedFuelCheck();
                if (!string.IsNullOrEmpty(fuelCheck))
                {
                    retval.FuelCheckAtLeastEvery = fuelCheck;
                }
                retval.UseIsolatedAerodromeProcedure = false;
                retval.FuelPolicyCode = 2.ToString();
                retval.FuelPolicyValue = route.PDPFuelPackage.BaseLineActualFuel.In<Pound>().ToString(CultureInfo.InvariantCulture);
            }

            retval.AirportCategory = FormatAirportCategories(flightSpec.User, flightSpec);
            // Route comparisons always send NOT_SET; other types use the account's configured type
            // of operation, upper-cased.
            retval.TypeOfOperation = flightCalculationType == EFlightCalculationType.RouteCompareSimple || flightCalculationType == EFlightCalculationType.RouteCompareAdvanced ? TypeOfOperationSettings.NOT_SET.ToString().ToUpperInvariant() : ConfigurationHelper.GetConfiguration(flightSpec.User).Features.TypeOfOperation.ToString().ToUpperInvariant();

            // Fuel rule fields are copied unchanged, only when a rule is set.
            if (flightSpec.FuelRule != null)
            {
                retval.FuelRuleName = flightSpec.FuelRule.RuleName;
                retval.FuelRuleRemark = flightSpec.FuelRule.Remark;
                retval.FuelRuleFinalReserveAltitude = flightSpec.FuelRule.FinalReserveAltitude;
                retval.FuelRuleFuelFlowType = flightSpec.FuelRule.FuelFlowType;
                retval.FuelRuleContigencyFuelPercentage = flightSpec.FuelRule.ContigencyFuelPercentage;
            }
            
            retval.IncludeContingencyFuelInRcfHeader = ConfigurationHelper.GetConfiguration(flightSpec.User).Features.IncludeContingencyFuelInRcfHeaderBool;
            retval.IncludeTimeForContingencyFuel = ConfigurationHelper.GetConfiguration(flightSpec.User).Features.IncludeTimeForContingencyFuelBool;
            retval.CustomTypeOfFlight = FindCustomTypeOfFlight(flightSpec.ATCTypeOfFlight, flightSpec.User.CurrentAccount);
            retval.UseEasaFuelScheme = flightSpec.UseEasaFuelScheme;

            SetAdditionalSIDSTARDistances(retval, flightSpec.User, flightSpec);

            retval.DisableAutomaticETOPSAddFuel = false;
            // Automatic ETOPS additional fuel is disabled when either the aircraft or the account
            // feature asks for it.
            if (flightSpec.Aircraft.DisableAutomaticETOPSAddFuel || ConfigurationHelper.GetConfiguration(flightSpec.User).Features.DisableAutomaticETOPSAddFuelBool)
            {
                retval.DisableAutomaticETOPSAddFuel = true;
            }

            // Single engine airports and sequences are listed only when the aircraft prints that
            // report and the destination data has at least one airport. Ranges are in nautical
            // miles and safety margins in feet.
            retval.DrawSingleEngineOpsAirports = flightSpec.Aircraft.ShouldPrintSingleEngineOpsReport;
            if(retval.DrawSingleEngineOpsAirports && flightSpec.DestinationSingleEngineOpsData != null && flightSpec.DestinationSingleEngineOpsData.SingleEngineOpsAirportList != null && flightSpec.DestinationSingleEngineOpsData.SingleEngineOpsAirportList.Any())
            {
                retval.SingleEngineOpsAirports = new List<PPSFLTSEOpsAirport>();
                foreach(ISingleEngineOpsAirport sEOpsAirport in flightSpec.DestinationSingleEngineOpsData.SingleEngineOpsAirportList)
                {
                    retval.SingleEngineOpsAirports.Add(new PPSFLTSEOpsAirport()
                    {
                        AirportIcaoCode = sEOpsAirport.Airport.Identifier,
                        SingleEngineGlideRange = sEOpsAirport.Range.In(new Utility.ASUnits.Length.NauticalMile(), -1),
                        BasedOnFlightlevel = MSingleEngineOpsReportGenerator.ConvertToFlightlevelInteger(sEOpsAirport.BasedOnFlightlevel),
                        SafetyMargin = sEOpsAirport.SafetyMargin.In(new Utility.ASUnits.Length.Feet(), -1)
                    });
                }
                retval.SingleEngineOpsSequences = new List<PPSFLTSEOpsSequence>();
                foreach (ISingleEngineOpsSequence sEOpsSequence in flightSpec.DestinationSingleEngineOpsData.SingleEngineOpsSequenceList)
                {
                    retval.SingleEngineOpsSequences.Add(new PPSFLTSEOpsSequence()
                    {
                        SequenceType = sEOpsSequence.SequenceType.ToString(),
                        EntryTime = sEOpsSequence.EntryTime,
                        ExitTime = sEOpsSequence.ExitTime,
                        EntryLatitude = sEOpsSequence.EntryPosition.Latitude,
                        EntryLongitude = sEOpsSequence.EntryPosition.Longitude,
                        ExitLatitude = sEOpsSequence.ExitPosition.Latitude,
                        ExitLongitude = sEOpsSequence.ExitPosition.Longitude
                    });
                }
            }

            // Collapse and hide options for the printed routes come from account features and are
            // copied unchanged.
            retval.ClimbDescendSpeedsHide = ConfigurationHelper.GetConfiguration(flightSpec.User).Features.ClimbDescendSpeedsHideBool;
            retval.MainRouteSIDCollapsed = ConfigurationHelper.GetConfiguration(flightSpec.User).Features.MainRouteSIDCollapsedBool;
            retval.MainRouteSTARCollapsed = ConfigurationHelper.GetConfiguration(flightSpec.User).Features.MainRouteSTARCollapsedBool;
            retval.AlternateRouteSIDMissedApproachCollapsed = ConfigurationHelper.GetConfiguration(flightSpec.User).Features.AlternateRouteSIDMissedApproachCollapsedBool;
            retval.AlternateRouteSTARCollapsed = ConfigurationHelper.GetConfiguration(flightSpec.User).Features.AlternateRouteSTARCollapsedBool;
            // Unlike the aircraft data step, a failure while setting PPS settings is logged and
            // rethrown, so no file is returned.
            try
            {
                SetPPSSettings(retval, flightSpec);
            }
            catch (Exception ex)
            {
                ASLogManager.Instance.GetLogger(GetType()).Debug("An error occurred while setting PPS Settings" + Environment.NewLine + ex.ToString());
                throw ex;
            }
            // Besides this file, the only effects of the call are the rewritten
            // flightSpec.AdequateAirportList and the replaced airport information manager.
            return retval;
        }
    }
}
