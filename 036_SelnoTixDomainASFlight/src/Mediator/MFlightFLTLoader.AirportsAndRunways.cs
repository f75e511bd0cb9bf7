/*
 * Maps the fields of a parsed FLTFile onto an EFlightSpecification: the cruise and holding fuel
 * cruise profiles, the departure, destination, alternate, take-off alternate, ERA, ETOPS and
 * standard alternate airports, the SID/STAR options, the icing percentage and the runways.
 * ValidateFLTFile is the public entry point; it calls ToFlightSpec and turns any exception into
 * text on the returned error result. Airport lookups go through GetAirportManagerInstance keyed by
 * flightSpec.DepartureTime, so that time should be set before InitializeAirports runs.
 * InitializeRunways only fills a runway for an airport already set on the specification, so it
 * gives results only after InitializeAirports. A recalc specification can override the cruise
 * profile and both alternates, and it clears stored alternate flight levels and routes when an
 * alternate changes.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.ASFlight.Entity.GoogleLocalTime;
using SelnoTix.Domain.ASFlight.Entity.StandardAlternate;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.FlightSpecificationErrorHandling;
using SelnoTix.Domain.ASFlight.Mediator.Adapters;
using SelnoTix.Domain.ASInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.Enums;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.ASRoute.ExtentionMethods;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.Speed;
using SelnoTix.NavigationDatabase.Route;
using VB.SelnoTix.LegacyFoundation.ASFLTFileFoundation;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.Domain.Airport;
using SelnoTix.Domain.ASMediator;
using SelnoTix.Utility.ASUnits.Length;

namespace SelnoTix.Domain.ASFlight.Mediator
{
    public partial class MFlightFLTLoader
    {
        /// <summary>
        /// Picks the current cruise profile in this order: the recalc CruiseProfileId when it is
        /// not -1, then FLT.CruiseProfile parsed as an int, then the standard aircraft
        /// configuration, then an interpolated profile built from
        /// FLT.InterpolatedCruiseProfileMachIndex. For example, a recalc id of 7 together with
        /// FLT.CruiseProfile "3" looks up 7. Whenever a lookup fails, the aircraft state keeps
        /// whatever profile it already had.
        /// </summary>
        private void InitializeAircraftCruiseProfile(FLTFile FLT, EFlightSpecification flightSpec, IERecalcFlightSpecification recalcFlight, ref FlightSpecificationErrorResult errorResult)
        {
            //If recalc we want to use the flight profile id instead of the FLTFile because that value has not been updated on the FLTFile
            if (!string.IsNullOrEmpty(FLT.CruiseProfile) || (recalcFlight != null && recalcFlight.CruiseProfileId != -1))
            {
                // initSuccess becomes false only when FLT.CruiseProfile is not a number, such as
                // "abc"; the lookup is then skipped and the state is left unchanged.
                bool initSuccess = true;
                int crProfileId = 0;

                if (recalcFlight != null && recalcFlight.CruiseProfileId != -1)
                {
                    crProfileId = recalcFlight.CruiseProfileId;
                }
                else
                {
                    ASLogManager.Instance.GetLogger(typeof(MFlightFLTLoader)).DebugFormat("Cruise profile ID in FLT is: {0}", FLT.CruiseProfile);
                    if (!int.TryParse(FLT.CruiseProfile, out crProfileId))
                    {
                        initSuccess = false;
                    }
                }

                if (initSuccess)
                {
                    ASLog log = ASLogManager.Instance.GetLogger(typeof(MFlightFLTLoader));
                    log.DebugFormat("Found cruise profile with ID: {0}", crProfileId);

                    // Finds the profile by Id on the aircraft type's own list; the cast requires
                    // Aircraft.Type to be an EAircraftType. If several profiles share an Id, the
                    // first one wins.
                    IEAircraftCruiseProfile crProfile = ((EAircraftType)flightSpec.Aircraft.Type).CruiseProfileList.FirstOrDefault(c=> c.Id == crProfileId);
                    if (crProfile != null)
                    {
                        ((EAircraftState)flightSpec.AircraftState).CurrentCruiseProfile = crProfile;
                    }
                    else
                    {
                        // A missing id is only logged at debug level and is never reported through
                        // errorResult.
                        log.DebugFormat("Unable to find the specified cruise profile on the airraft");
                    }
                }
            }
            else
            {
                // Reached only when neither the FLT nor the recalc gives an id; the standard
                // aircraft configuration is tried before the interpolated index.
                var standardCruiseProfile = GetStandardCruiseProfileFromStandardAircraftConfiguration(flightSpec, m_StandardACConfiguration);
                // Returns early only when the standard profile exists and differs from the current
                // one. If it is already the current profile, control falls through, and a valid
                // interpolated index can then replace it.
                if (standardCruiseProfile != null && flightSpec.AircraftState.CurrentCruiseProfile != standardCruiseProfile)
                {
                    ((EAircraftState)flightSpec.AircraftState).CurrentCruiseProfile = standardCruiseProfile;
                    return;
                }

                if (!string.IsNullOrEmpty(FLT.InterpolatedCruiseProfileMachIndex))
                {
                    ASLog log = ASLogManager.Instance.GetLogger(typeof(MFlightFLTLoader));
                    log.DebugFormat("InterpolatedCruise profile ID in FLT is: {0}", FLT.InterpolatedCruiseProfileMachIndex);
                    int geWeight = 0;
                    // The parsed number goes to CreateInterpolatedProfile as geWeight; "0" parses
                    // and is passed on as 0, while a non-numeric string skips interpolation
                    // entirely.
                    if (int.TryParse(FLT.InterpolatedCruiseProfileMachIndex, out geWeight))
                    {
                        log.DebugFormat("Found interpolated cruise profile with ID: {0}", geWeight);

                        // Reuses standardCruiseProfile to hold the interpolated result, so the
                        // null check below tests the interpolated profile and not the standard
                        // one.
                        standardCruiseProfile = ((EAircraftType)flightSpec.Aircraft.Type).CruiseProfileList.CreateInterpolatedProfile(geWeight);

                        if (standardCruiseProfile != null)
                        {
                            ((EAircraftState)flightSpec.AircraftState).CurrentCruiseProfile = standardCruiseProfile;
                            
                        }
                        else
                        {
                            log.DebugFormat("Unable to find the specified interpolated cruise profile on the airraft");
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Same precedence as the cruise profile, but with no recalc override: the
        /// FLT.HoldingFuelCruiseProfile id, then the standard configuration, then the interpolated
        /// holding index. The result is written to flightSpec.HoldingFuelSpecification, which must
        /// not be null.
        /// </summary>
        private void InitializeHoldingFuelCruiseProfile(FLTFile FLT, EFlightSpecification flightSpec, ref FlightSpecificationErrorResult errorResult)
        {
            if (!string.IsNullOrEmpty(FLT.HoldingFuelCruiseProfile))
            {
                bool initSuccess = true;
                int crProfileId = 0;
                ASLog log = ASLogManager.Instance.GetLogger(typeof(MFlightFLTLoader));
                log.DebugFormat("HoldingFuelCruise profile ID in FLT is: {0}", FLT.HoldingFuelCruiseProfile);

                // A non-numeric id skips the lookup, so HoldingFuelCruiseProfile keeps its earlier
                // value.
                if (!int.TryParse(FLT.HoldingFuelCruiseProfile, out crProfileId))
                {
                    initSuccess = false;
                }

                if (initSuccess)
                {
                    log.DebugFormat("Found holding fuel cruise profile with ID: {0}", crProfileId);

                    // Searches the same aircraft type list as the cruise profile, so the holding
                    // profile can be the very object used for cruise.
                    IEAircraftCruiseProfile crProfile = ((EAircraftType)flightSpec.Aircraft.Type).CruiseProfileList.FirstOrDefault(c => c.Id == crProfileId);
                    if (crProfile != null)
                    {
                        flightSpec.HoldingFuelSpecification.HoldingFuelCruiseProfile = crProfile;
                    }
                    else
                    {
                        log.DebugFormat("Unable to find the specified holding fuel cruise profile on the airraft");
                    }
                }
            }
            else
            {
                var standardCruiseProfile = GetStandardCruiseProfileFromStandardAircraftConfiguration(flightSpec, m_StandardACConfiguration);
                // Returns early only on a change; if the standard profile is already set, the
                // interpolated holding index is still evaluated and may replace it.
                if (standardCruiseProfile != null && flightSpec.HoldingFuelSpecification.HoldingFuelCruiseProfile != standardCruiseProfile)
                {
                    flightSpec.HoldingFuelSpecification.HoldingFuelCruiseProfile = standardCruiseProfile;
                    return;
                }

                if (!string.IsNullOrEmpty(FLT.InterpolatedHoldingFuelCruiseProfileMachIndex))
                {
                    ASLog log = ASLogManager.Instance.GetLogger(typeof(MFlightFLTLoader));
                    log.DebugFormat("InterpolatedHoldingFuelCruise profile ID in FLT is: {0}", FLT.InterpolatedHoldingFuelCruiseProfileMachIndex);

                    int geWeight = 0;
                    if (int.TryParse(FLT.InterpolatedHoldingFuelCruiseProfileMachIndex, out geWeight))
                    {
                        log.DebugFormat("Found interpolated holding fuel cruise profile with ID: {0}", geWeight);

                        // A null from CreateInterpolatedProfile leaves the holding profile
                        // unchanged and is only logged.
                        standardCruiseProfile = ((EAircraftType)flightSpec.Aircraft.Type).CruiseProfileList.CreateInterpolatedProfile(geWeight);

                        if (standardCruiseProfile != null)
                        {
                            flightSpec.HoldingFuelSpecification.HoldingFuelCruiseProfile = standardCruiseProfile;
                        }
                        else
                        {
                            log.DebugFormat("Unable to find the specified interpolated holding fuel cruise profile on the airraft");
                        }
                    }
                }
            }
        }


        /// <summary>
        /// result stays null if ToFlightSpec throws. The exception message is added to ErrorString
        /// after a newline, and ErrorCode is not changed here, so it stays NotSet unless
        /// ToFlightSpec changed it through the ref before throwing. Callers need to check both
        /// result and the error string.
        /// </summary>
        public FlightSpecificationErrorResult ValidateFLTFile(FLTFile FLT, string flightListSource, out EFlightSpecification result, IERecalcFlightSpecification recalcFlight = null)
        {
            // Assigned first so the out parameter has a value on the exception path.
            result = null;

            FlightSpecificationErrorResult flightSpecificationError = new FlightSpecificationErrorResult()
            {
                ErrorCode = FlightSpecificationErrorCode.NotSet,
                ErrorString = string.Empty,
            };

            try
            {
                result = ToFlightSpec(FLT, flightListSource, ref flightSpecificationError, recalcFlight);
            }
            catch (Exception ex)
            {
                // Appends the message instead of replacing it, so text already written by
                // ToFlightSpec is kept; an empty ErrorString therefore gains a leading newline.
                flightSpecificationError.ErrorString += Environment.NewLine + ex.Message;
            }

            return flightSpecificationError;
        }



        /// <summary>
        /// Resolves the airports in a fixed order: departure, destination, SID/STAR options, ALT1,
        /// ALT2, take-off alternate, ERA, ETOPS, icing percentage and standard alternates. An
        /// unknown departure, destination, ALT1, ALT2 or take-off alternate throws an
        /// ASFlightException, so every later field stays unset. Unknown ERA or ETOPS airports are
        /// only logged.
        /// </summary>
        private void InitializeAirports(FLTFile FLT, EFlightSpecification flightSpec, IERecalcFlightSpecification recalcFlight, ref FlightSpecificationErrorResult errorResult)
        {
            string ALT1Identifier;
            string ALT2Identifier;

            // Departure Airport
            if (!string.IsNullOrEmpty(FLT.ADEP))
            {
                // The airport manager is picked by departure time, so the same ICAO can resolve
                // differently for different flight dates.
                IAirport airport = GetAirportManagerInstance(flightSpec.DepartureTime).GetAirportByICAO(FLT.ADEP);

                if (airport == null)
                {
                    throw new ASFlightException(string.Format("Departure Airport: {0} not found", FLT.ADEP));
                }
                else
                {
                    // IsUserAirportValid either returns true or throws, so any airport that is
                    // found ends up assigned.
                    if (IsUserAirportValid(airport))
                    {
                        flightSpec.DepartureAirport = airport;
                    }
                }

                // A fresh LocalTime is created every time. Succes is set only when both the time
                // zone and daylight saving strings are present, and the strings are copied without
                // parsing.
                flightSpec.DepartureLocalTime = new LocalTime();
                if (!string.IsNullOrEmpty(FLT.ADEPTimeZoneOffsetInSec) && !string.IsNullOrEmpty(FLT.ADEPDaylightSavingInSec))
                {
                    flightSpec.DepartureLocalTime.Succes = true;
                    flightSpec.DepartureLocalTime.DaylightSavingsOffset = FLT.ADEPDaylightSavingInSec;
                    flightSpec.DepartureLocalTime.TimezoneOffsetInSeconds = FLT.ADEPTimeZoneOffsetInSec;
                }

                if (!string.IsNullOrEmpty(FLT.AdditionalSIDDistance))
                {
                    int inTemp = 0;
                    // The TryParse result is ignored, so a non-numeric value such as "abc" stores
                    // 0 rather than keeping the earlier distance.
                    int.TryParse(FLT.AdditionalSIDDistance, out inTemp);
                    flightSpec.AdditionalSIDDistance = inTemp;
                }
            }

            // Destination Airport
            if (!string.IsNullOrEmpty(FLT.DEST))
            {
                IAirport airport = GetAirportManagerInstance(flightSpec.DepartureTime).GetAirportByICAO(FLT.DEST);

                if (airport == null)
                {
                    throw new ASFlightException(string.Format("Destination Airport: {0} not found", FLT.DEST));
                }
                else
                {
                    if (IsUserAirportValid(airport))
                    {
                        flightSpec.DestinationAirport = airport;
                    }
                }
                // Same local time rule as the departure, with both DEST offset strings required.
                flightSpec.DestintationLocalTime = new LocalTime();
                if (!string.IsNullOrEmpty(FLT.DESTDaylightSavingInSec) && !string.IsNullOrEmpty(FLT.DESTTimeZoneOffsetInSec))
                {
                    flightSpec.DestintationLocalTime.Succes = true;
                    flightSpec.DestintationLocalTime.DaylightSavingsOffset = FLT.DESTDaylightSavingInSec;
                    flightSpec.DestintationLocalTime.TimezoneOffsetInSeconds = FLT.DESTTimeZoneOffsetInSec;
                }

                if (!string.IsNullOrEmpty(FLT.AdditionalSTARDistance))
                {
                    int inTemp = 0;
                    // As with the SID distance, a bad number stores 0.
                    int.TryParse(FLT.AdditionalSTARDistance, out inTemp);
                    flightSpec.AdditionalSTARDistance = inTemp;
                }
            }

            // Calculation ov SID/STAR
            flightSpec.SIDSTARCalculationOptions = SIDSTARExtentionMethods.GetDefaultSIDSTARCalculationSpecification();
            // FSS wins over LSS; if both flags are set, only FullSIDSTARCalculation is enabled on
            // the fresh default options.
            if (FLT.UseFSS)
            {
                flightSpec.SIDSTARCalculationOptions.FullSIDSTARCalculation = true;
            }
            else if (FLT.UseLSS)
            {
                flightSpec.SIDSTARCalculationOptions.UseLongestSIDSTAR = true;
            }

            // Both default distances must be present and numeric, or neither is applied. For
            // example, SID "25" with STAR "x" keeps the defaults, while "25" and "30" give 25 NM
            // and 30 NM.
            if (!string.IsNullOrEmpty(FLT.DefaultSIDDistance) && !string.IsNullOrEmpty(FLT.DefaultSTARDistance))
            {
                int defSidDistance = 0;
                int defStarDistance = 0;
                if (int.TryParse(FLT.DefaultSIDDistance, out defSidDistance) && int.TryParse(FLT.DefaultSTARDistance, out defStarDistance))
                {
                    flightSpec.SIDSTARCalculationOptions.DefaultSIDDistance = ASLength.Create<NauticalMile>(defSidDistance);
                    flightSpec.SIDSTARCalculationOptions.DefaultSTARDistance = ASLength.Create<NauticalMile>(defStarDistance);
                }
            }



            // ALT1 Airport
            // Check for recalculation
            ALT1Identifier = FLT.ALT1;
            // With a recalc whose ALT1 differs from FLT.ALT1, or that has no ALT1, the FLT ATC and
            // level fields, the ALT1 flight level and the ALT1 route are cleared, so data for the
            // old alternate is not reused. Clearing FLT.ATCA1 also stops ALT1LocalTime from being
            // built below.
            if (recalcFlight != null)
            {
                if (!string.IsNullOrEmpty(recalcFlight.Alt1))
                {
                    if (recalcFlight.Alt1 != ALT1Identifier)
                    {
                        FLT.ATCA1 = "";
                        FLT.FLA1 = "";
                        flightSpec.SetFlightLevelAlt1(0, EFlightLevelSource.NotSet);
                        flightSpec.ALT1Route = null;
                    }
                }
                else
                {
                    FLT.ATCA1 = "";
                    FLT.FLA1 = "";
                    flightSpec.SetFlightLevelAlt1(0, EFlightLevelSource.NotSet);
                    flightSpec.ALT1Route = null;
                }
                // The recalc value replaces the FLT value even when it is empty; in that case no
                // ALT1 is set at all.
                ALT1Identifier = recalcFlight.Alt1;
            }

            if (!string.IsNullOrEmpty(ALT1Identifier))
            {
                IAirport airport = GetAirportManagerInstance(flightSpec.DepartureTime).GetAirportByICAO(ALT1Identifier);

                if (airport == null)
                {
                    throw new ASFlightException(string.Format("ALT1 Airport: {0} not found", ALT1Identifier));
                }
                else
                {
                    if (IsUserAirportValid(airport))
                    {
                        // The `as` cast gives null, without throwing, when the resolved airport is
                        // not an EAirport.
                        flightSpec.ALT1 = airport as EAirport;

                        // Check if ALT1 has LocalTime if FlightLevel is present
                        if (!string.IsNullOrEmpty(FLT.ATCA1))
                        {
                            flightSpec.ALT1LocalTime = new LocalTime();
                            if (!string.IsNullOrEmpty(FLT.ALT1DaylightSavingInSec) && !string.IsNullOrEmpty(FLT.ALT1TimeZoneOffsetInSec))
                            {
                                flightSpec.ALT1LocalTime.Succes = true;
                                flightSpec.ALT1LocalTime.DaylightSavingsOffset = FLT.ALT1DaylightSavingInSec;
                                flightSpec.ALT1LocalTime.TimezoneOffsetInSeconds = FLT.ALT1TimeZoneOffsetInSec;
                            }
                        }

                        if (!string.IsNullOrEmpty(FLT.AdditionalDEPALT1Distance))
                        {
                            int inTemp = 0;
                            // A non-numeric value stores 0, as with the other additional
                            // distances.
                            int.TryParse(FLT.AdditionalDEPALT1Distance, out inTemp);
                            flightSpec.AdditionalDEPALT1Distance = inTemp;
                        }

                        if (!string.IsNullOrEmpty(FLT.AdditionalSTARALT1Distance))
                        {
                            int inTemp = 0;
                            int.TryParse(FLT.AdditionalSTARALT1Distance, out inTemp);
                            flightSpec.AdditionalSTARAlt1Distance = inTemp;
                        }
                    }
                }
            }

            // ALT2 Airport
            // Check for recalculation
            ALT2Identifier = FLT.ALT2;
            // With a recalc, ALT2 depends on the ALT1 resolved above. A non-empty recalc ALT2 that
            // differs from ALT1 clears the ALT2 data only when it also differs from FLT.ALT2. An
            // empty recalc ALT2, or one equal to ALT1, clears it always.
            if (recalcFlight != null)
            {
                if (!string.IsNullOrEmpty(ALT1Identifier))
                {
                    if (!string.IsNullOrEmpty(recalcFlight.Alt2) && recalcFlight.Alt2 != ALT1Identifier)
                    {
                        if (recalcFlight.Alt2 != ALT2Identifier)
                        {
                            FLT.ATCA2 = "";
                            FLT.FLA2 = "";
                            flightSpec.SetFlightLevelAlt2(0, EFlightLevelSource.NotSet);
                            flightSpec.ALT2Route = null;
                        }
                    }
                    else
                    {
                        FLT.ATCA2 = "";
                        FLT.FLA2 = "";
                        flightSpec.SetFlightLevelAlt2(0, EFlightLevelSource.NotSet);
                        flightSpec.ALT2Route = null;
                    }
                    // The recalc identifier is taken in every case where ALT1 is present,
                    // including when it is empty, which leaves ALT2 unset.
                    ALT2Identifier = recalcFlight.Alt2;
                }
                else
                {
                    // Without an ALT1, ALT2 is dropped; if the recalc still names an ALT2, a
                    // warning is logged and the whole initialization is aborted by the throw.
                    // Without a recalc, this check does not apply and FLT.ALT2 is used even when
                    // there is no ALT1.
                    ALT2Identifier = null;
                    if (!string.IsNullOrEmpty(recalcFlight.Alt2))
                    {
                        ASLog log = ASLogManager.Instance.GetLogger(typeof(MFlightFLTLoader));
                        string msg = string.Format("Can't use alternate airport 2 '{0}' - Missing alternate airport 1.", recalcFlight.Alt2);
                        log.Warning(msg);
                        throw new ASFlightException(msg);
                    }
                }
            }
            if (!string.IsNullOrEmpty(ALT2Identifier))
            {
                IAirport airport = GetAirportManagerInstance(flightSpec.DepartureTime).GetAirportByICAO(ALT2Identifier);

                if (airport == null)
                {
                    throw new ASFlightException(string.Format("ALT2 Airport: {0} not found", ALT2Identifier));
                }
                else
                {
                    if (IsUserAirportValid(airport))
                    {
                        // As for ALT1, the `as` cast can yield null without an exception.
                        flightSpec.ALT2 = airport as EAirport;

                        // ALT2 local time follows the ALT1 rule: it is built only while FLT.ATCA2
                        // is non-empty.
                        if (!string.IsNullOrEmpty(FLT.ATCA2))
                        {
                            flightSpec.ALT2LocalTime = new LocalTime();
                            if (!string.IsNullOrEmpty(FLT.ALT2DaylightSavingInSec) && !string.IsNullOrEmpty(FLT.ALT2TimeZoneOffsetInSec))
                            {
                                flightSpec.ALT2LocalTime.Succes = true;
                                flightSpec.ALT2LocalTime.DaylightSavingsOffset = FLT.ALT2DaylightSavingInSec;
                                flightSpec.ALT2LocalTime.TimezoneOffsetInSeconds = FLT.ALT2TimeZoneOffsetInSec;
                            }
                        }

                        if (!string.IsNullOrEmpty(FLT.AdditionalDEPALT2Distance))
                        {
                            int inTemp = 0;
                            int.TryParse(FLT.AdditionalDEPALT2Distance, out inTemp);
                            // A non-numeric value stores 0.
                            flightSpec.AdditionalDEPALT2Distance = inTemp;
                        }

                        if (!string.IsNullOrEmpty(FLT.AdditionalSTARALT2Distance))
                        {
                            int inTemp = 0;
                            int.TryParse(FLT.AdditionalSTARALT2Distance, out inTemp);
                            flightSpec.AdditionalSTARAlt2Distance = inTemp;
                        }
                    }
                }
            }

            // Take-off alternate airport
            if (!string.IsNullOrEmpty(FLT.TakeOffAlternate))
            {
                // Unlike ALT1 and ALT2, the take-off alternate is stored as the IAirport itself,
                // with no EAirport cast.
                IAirport airport = GetAirportManagerInstance(flightSpec.DepartureTime).GetAirportByICAO(FLT.TakeOffAlternate);

                if (airport == null)
                {
                    throw new ASFlightException(string.Format("TakeOff alternate Airport: {0} not found", FLT.TakeOffAlternate));
                }
                else
                {
                    if (IsUserAirportValid(airport))
                    {
                        flightSpec.DALT = airport;
                    }
                    else
                    {
                        ASLogManager.Instance.GetLogger(typeof(MFlightFLTLoader)).WarningFormat("Unidentifiable TakeOff alternate airport with ICAO {0} found, ignoring", FLT.TakeOffAlternate);
                    }
                }
            }

            // ERA airport
            if (!string.IsNullOrEmpty(FLT.ERAAirport) && !string.IsNullOrEmpty(FLT.IsERAFlight) && FLT.IsERAFlight != "0")
            {
                // Used only when FLT.IsERAFlight is non-empty and not "0", so values such as "1"
                // or "true" both enable it. An unknown ERA airport is logged and skipped, and
                // IsUserAirportValid is not applied to it.
                IAirport airport = GetAirportManagerInstance(flightSpec.DepartureTime).GetAirportByICAO(FLT.ERAAirport);

                if (airport != null)
                {
                    flightSpec.ERAAirport = airport;
                }
                else
                {
                    ASLogManager.Instance.GetLogger(typeof(MFlightFLTLoader)).WarningFormat("Unidentifiable ERA airport with ICAO {0} found, ignoring", FLT.ERAAirport);
                }
            }

            // EOPS / ETOPS
            if (!string.IsNullOrEmpty(FLT.IsEropsEtops))
            {
                // Only "1" or a case-insensitive "true" set the flag; any other value leaves
                // IsExOPSFlight as it was and does not reset it to false.
                if (FLT.IsEropsEtops == "1" || FLT.IsEropsEtops.ToLower() == "true")
                {
                    flightSpec.IsExOPSFlight = true;
                }
            }

            // A structured ExOPSAirportList in the FLT takes precedence; the packed
            // EtopsAlternates string is read only when that list is null or empty.
            if (FLT.ExOPSAirportList == null || !FLT.ExOPSAirportList.Any())
            {
                if (!string.IsNullOrEmpty(FLT.EtopsAlternates))
                {
                    // The packed string is read as four-character ICAO codes back to back. Twelve
                    // characters give three codes, at offsets 0, 4 and 8. Ten characters fail this
                    // check, log a warning and leave ExOPSAirportList unchanged.
                    if ((FLT.EtopsAlternates.Length) % 4 == 0)
                    {
                        // Lazy sequence; the substrings are produced while the foreach below runs.
                        IEnumerable<string> icaos = Enumerable.Range(0, FLT.EtopsAlternates.Length / 4).Select(i => FLT.EtopsAlternates.Substring(i * 4, 4));
                        List<IAirport> eTOPS = new List<IAirport>();
                        foreach (string icao in icaos)
                        {
                            IAirport airport = GetAirportManagerInstance(flightSpec.DepartureTime).GetAirportByICAO(icao);
                            if (airport != null)
                            {
                                eTOPS.Add(airport);
                            }
                            else
                            {
                                ASLogManager.Instance.GetLogger(typeof(MFlightFLTLoader)).WarningFormat("Unidentifiable ETOPS airport found, {0}, ignoring", icao);
                            }
                        }
                        // Unknown codes are skipped, so the stored list can be shorter than the
                        // string or empty, and it replaces any earlier list.
                        flightSpec.ExOPSAirportList = eTOPS;
                    }
                    else
                    {
                        ASLogManager.Instance.GetLogger(typeof(MFlightFLTLoader)).WarningFormat("ETOPS airport string is in illegal format");
                    }
                }
            }
            else
            {
                List<IAirport> eTOPS = new List<IAirport>();
                foreach (var airport in FLT.ExOPSAirportList)
                {
                    // Each entry is looked up again by identifier through the date-specific
                    // manager; the resolved airport, not the FLT entry, is stored.
                    var React = GetAirportManagerInstance(flightSpec.DepartureTime).GetAirportByICAO(airport.Identifier);

                    if (React != null)
                    {
                        eTOPS.Add(React);
                    }
                    else
                    {
                        ASLogManager.Instance.GetLogger(typeof(MFlightFLTLoader)).WarningFormat("Unidentifiable ETOPS airport found, {0}, ignoring", airport.ToFLTLine());
                    }
                }
                flightSpec.ExOPSAirportList = eTOPS;
            }


            // Icing percentage
            int icPercentage = 0;
            // Applied only when the value parses and falls inside the configured Min/Max range,
            // both ends included. With a range of 0 to 100, "120" or "abc" leave IcingPercentage
            // unchanged.
            if (!string.IsNullOrEmpty(FLT.IcingPercentage) && int.TryParse(FLT.IcingPercentage, out icPercentage))
            {
                if (icPercentage >= ASConfiguration.EApplication.GenericInstance.ApplicationSettings.MinIcingPercentage && icPercentage <= ASConfiguration.EApplication.GenericInstance.ApplicationSettings.MaxIcingPercentage)
                {
                    flightSpec.IcingPercentage = icPercentage;
                }
            }

            // Standard alternates
            if (FLT.StandardAlternateAirportList != null && FLT.StandardAlternateAirportList.Any())
            {
                // Each identifier is resolved with no null check, so an unknown identifier yields
                // an entry whose AlternateAirport is whatever the lookup returns. The list is
                // replaced only when the FLT list is non-empty.
                flightSpec.StandardAlternateAirportList = FLT.StandardAlternateAirportList
                    .ToList()
                    .ConvertAll(a =>
                        new EStandardAlternateAirport()
                        {
                            AlternateAirport = GetAirportManagerInstance(flightSpec.DepartureTime).GetAirportByICAO(a.Identifier),
                        });
            }
        }

        /// <summary>
        /// Returns true for every airport. For an EUserAirport with an empty Identifier or FIR it
        /// throws a plain Exception built from m_UserAirportNotValidMessage, which a caller such as
        /// ValidateFLTFile reports as text. Airports of other types are not checked.
        /// </summary>
        private bool IsUserAirportValid(IAirport airport)
        {
            if (airport is EUserAirport)
            {
                if (string.IsNullOrEmpty(airport.Identifier))
                {
                    throw new Exception(string.Format(m_UserAirportNotValidMessage, airport.Identifier));
                }

                if (string.IsNullOrEmpty(airport.FIR))
                {
                    throw new Exception(string.Format(m_UserAirportNotValidMessage, airport.Identifier));
                }
            }

            return true;
        }



        /// <summary>
        /// Matches each runway by exact, case-sensitive equality of the airport identifier and the
        /// FLT runway identifier. A runway is set only when both the airport and the FLT runway
        /// field are present, and no match stores null, replacing any earlier runway.
        /// </summary>
        private void InitializeRunways(FLTFile FLT, EFlightSpecification flightSpec, IERecalcFlightSpecification recalcFlight, ref FlightSpecificationErrorResult errorResult)
        {
            // A DepartureTime of DateTime.MinValue, meaning it was never set, falls back to the
            // current UTC time when choosing the navigation data.
            NavigationRepository navQuery = NavigationDataManagerAccessor.Instance(flightSpec.DepartureTime == DateTime.MinValue ? DateTime.UtcNow : flightSpec.DepartureTime, true).Repository;

            // Departure Runway
            if (flightSpec.DepartureAirport != null && !string.IsNullOrEmpty(FLT.DepartureRunway))
            {
                // Each lookup scans the repository's Runways and takes the first match; for
                // example, departure runway "09L" matches only a runway named exactly "09L" at the
                // departure airport.
                flightSpec.DepartureRunway = navQuery.Runways.FirstOrDefault(r => r.Airport.Identifier == flightSpec.DepartureAirport.Identifier && r.Identifier == FLT.DepartureRunway);
            }
            // Destination Runway
            if (flightSpec.DestinationAirport != null && !string.IsNullOrEmpty(FLT.DestinationRunway))
            {
                flightSpec.DestinationRunway = navQuery.Runways.FirstOrDefault(r => r.Airport.Identifier == flightSpec.DestinationAirport.Identifier && r.Identifier == FLT.DestinationRunway);
            }
            // ALT1 Runway
            if (flightSpec.ALT1 != null && !string.IsNullOrEmpty(FLT.ALT1Runway))
            {
                flightSpec.ALT1Runway = navQuery.Runways.FirstOrDefault(r => r.Airport.Identifier == flightSpec.ALT1.Identifier && r.Identifier == FLT.ALT1Runway);
            }
            // ALT2 Runway
            if (flightSpec.ALT2 != null && !string.IsNullOrEmpty(FLT.ALT2Runway))
            {
                flightSpec.ALT2Runway = navQuery.Runways.FirstOrDefault(r => r.Airport.Identifier == flightSpec.ALT2.Identifier && r.Identifier == FLT.ALT2Runway);
            }

            // The take-off alternate runway comes from FLT.TOALTRunway and is looked up only when
            // DALT was resolved in InitializeAirports.
            if (flightSpec.DALT != null && !string.IsNullOrEmpty(FLT.TOALTRunway))
            {
                flightSpec.DALTRunway = navQuery.Runways.FirstOrDefault(r => r.Airport.Identifier == flightSpec.DALT.Identifier && r.Identifier == FLT.TOALTRunway);
            }
        }
    }
}
