/*
 * Copies relief-fuel (RCF), adequate, driftdown and single engine airports, aircraft settings,
 * ETOPS circles and mass limits from a parsed FLTFile onto an EFlightSpecification. Airport codes
 * go through GetAirportManagerInstance(flightSpec.DepartureTime).GetAirportByICAO. Most codes that
 * don't resolve are logged and skipped; an unresolved alternate RCF airport is skipped without a
 * log. Errors travel through the shared ref errorResult: SetErrorResultErrorCodeAndErrorString
 * stores the code and text of a step before it runs. Only a missing aircraft sets ErrorOccurred
 * here. InitializeAircraftMassLimits skips the landing limits when ErrorOccurred is set after the
 * takeoff limits.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility;
using SelnoTix.Utility.ASAviationCodes;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASGeometry;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.Utility.ASUnits.Speed;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASFlight.Entity;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification.FlightRules;
using SelnoTix.Domain.ASFlight.Entity.SingleEngineOps;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.FlightSpecificationErrorHandling;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Domain.Aircraft;
using VB.SelnoTix.LegacyFoundation.ASFLTFileFoundation;

namespace SelnoTix.Domain.ASFlight.Mediator
{
    public partial class MFlightFLTLoader
    {
        #region RCF inialize methods

        /// <summary>
        /// Initialize RCF airports. If recalculating flight use RCF airport values from this object instead from FLT file. 
        /// Check this because it's PPS specific implementation 
        /// (Recalculation flight passes RCF airports from FLTFile to flight calculation normally not used in the standard flow)
        /// </summary>
        private void InitializeRCFAirports(FLTFile FLT,
            EFlightSpecification flightSpec,
            IERecalcFlightSpecification recalcFlight,
            ref FlightSpecificationErrorResult errorResult)
        {
            // Start from the FLT file's RCF values; when recalculating, the recalc object replaces
            // them field by field below.
            var rcfAirport = FLT.RCFAirport;
            var rcfWaypoint = FLT.RCFWaypoint;
            var rcfRoute = FLT.RCFRoute;
            var altRcfAirport = FLT.RCFALT;
            var altRcfRoute = FLT.RCFALTRoute;            

            // Each recalc value overrides only its own FLT counterpart, and only when non-empty.
            // For example, a recalc with only RCFAirport set keeps the FLT file's waypoint, route,
            // alternate airport and alternate route.
            if (recalcFlight != null)
            {
                if (!string.IsNullOrEmpty(recalcFlight.RCFAirport))
                {
                    rcfAirport = recalcFlight.RCFAirport;                    
                }
                if (!string.IsNullOrEmpty(recalcFlight.RCFWaypoint))
                {
                    rcfWaypoint = recalcFlight.RCFWaypoint;
                }

                if (!string.IsNullOrEmpty(recalcFlight.RCFRoute))
                {
                    rcfRoute = recalcFlight.RCFRoute;
                }

                if (!string.IsNullOrEmpty(recalcFlight.RCFALTAirport))
                {
                    altRcfAirport = recalcFlight.RCFALTAirport;
                }

                if (!string.IsNullOrEmpty(recalcFlight.RCFALTRoute))
                {
                    altRcfRoute = recalcFlight.RCFALTRoute;
                }
            }

            // When no RCF airport is named, nothing RCF-related is written to flightSpec, even if
            // a waypoint or routes are present.
            if (!string.IsNullOrEmpty(rcfAirport))
            {
                // The airport manager is chosen by the departure time, so the ICAO code is looked
                // up in the data for that time.
                var rcfAirportObject = GetAirportManagerInstance(flightSpec.DepartureTime).GetAirportByICAO(rcfAirport);

                if (rcfAirportObject != null)
                {
                    flightSpec.RCFAirport = rcfAirportObject;
                    flightSpec.RCFWaypoint = rcfWaypoint;
                    // RCFWaypoint is stored first and then read back as the route's waypoint. The
                    // RCF route is built with a new EInstrumentalFlightRules, whereas the
                    // alternate route below uses flightSpec.FlightRules.
                    flightSpec.RCFRoute = flightSpec.RCFFlightRouteController.CreateRCFRoute(new EInstrumentalFlightRules(), rcfRoute, flightSpec.RCFWaypoint);

                    // The alternate is only looked at once the main RCF airport has resolved. An
                    // alternate code that doesn't resolve is skipped with no log entry and no
                    // error.
                    if(!string.IsNullOrEmpty(altRcfAirport))
                    {
                        var altRCFAirportObject = GetAirportManagerInstance(flightSpec.DepartureTime).GetAirportByICAO(altRcfAirport);

                        if(altRCFAirportObject != null)
                        {
                            flightSpec.RCFAlternate = altRCFAirportObject;                    
                            flightSpec.RCFALTRoute = flightSpec.RCFAlternateFlightRouteController.CreateFlightRoute(flightSpec.FlightRules, altRcfRoute);
                        }
                    }
                }
                else
                {
                    // An unknown RCF airport throws on recalculation. On a normal load it only
                    // logs a warning and leaves every RCF field on flightSpec untouched.
                    if (recalcFlight != null)
                    {
                        // If recalcFlight is set, the error should be fatal, otherwise we should not crash.
                        ASLogManager.Instance.GetLogger(typeof(MFlightFLTLoader)).FatalErrorFormat("Unidentifiable RCF airport with ICAO {0}", rcfAirport);
                        throw new Exception(string.Format("Unidentifiable RCF airport with ICAO {0}", rcfAirport));
                    }
                    else
                    {
                        ASLogManager.Instance.GetLogger(typeof(MFlightFLTLoader)).WarningFormat("Unidentifiable RCF airport with ICAO {0} found, ignoring", rcfAirport);
                    }
                }
            }
        }

        /// <summary>
        /// Initialize adequate airports.
        /// </summary>
        private void InitializeAdequateAirports(FLTFile FLT,
            EFlightSpecification flightSpec,
            ref FlightSpecificationErrorResult errorResult)
        {
            // A null or empty FLT list leaves UserDefinedAdequateAirportList as it was. Otherwise
            // the list is replaced, even if no entry resolves and the new list is empty.
            if (FLT.AvailableAdequateAirportList != null && FLT.AvailableAdequateAirportList.Any())
            {
                var adequateAirportList = new List<IAirport>();

                foreach (var adequateAirport in FLT.AvailableAdequateAirportList)
                {
                    // Entries are resolved in FLT order. Unresolved entries are logged with their
                    // FLT line and dropped, so the result can be shorter than the input.
                    var adequateAirportObject = GetAirportManagerInstance(flightSpec.DepartureTime).GetAirportByICAO(adequateAirport.Identifier);

                    if (adequateAirportObject != null)
                    {
                        ASLogManager.Instance.GetLogger(typeof(MFlightFLTLoader)).DebugFormat("Adequate airport added: {0}", adequateAirportObject.Identifier);

                        adequateAirportList.Add(adequateAirportObject);
                    }
                    else
                    {
                        ASLogManager.Instance.GetLogger(typeof(MFlightFLTLoader)).WarningFormat("Unidentifiable adequate airport found, {0}, ignoring", adequateAirport.ToFLTLine());
                    }
                }

                flightSpec.UserDefinedAdequateAirportList = adequateAirportList;
            }

        }

        /// <summary>
        /// Initialize driftdown airports.
        /// </summary>
        private void InitializeDriftdownAirports(FLTFile FLT,
            EFlightSpecification flightSpec,
            ref FlightSpecificationErrorResult errorResult)
        {
            // The same rule as for adequate airports applies: a null or empty list keeps the
            // existing DriftdownAirportList, and any other list replaces it with only the resolved
            // airports.
            if (FLT.DriftdownAirportList != null && FLT.DriftdownAirportList.Any())
            {
                var driftdownAirports = new List<IAirport>();

                foreach (var driftdownAirport in FLT.DriftdownAirportList)
                {
                    var driftdownAirportObject = GetAirportManagerInstance(flightSpec.DepartureTime).GetAirportByICAO(driftdownAirport.Identifier);

                    if (driftdownAirportObject != null)
                    {
                        driftdownAirports.Add(driftdownAirportObject);
                    }
                    else
                    {
                        ASLogManager.Instance.GetLogger(typeof(MFlightFLTLoader)).WarningFormat("Unidentifiable driftdown airport found, {0}, ignoring", driftdownAirport.ToFLTLine());
                    }
                }

                flightSpec.DriftdownAirportList = driftdownAirports;
            }
        }

        /// <summary>
        /// Initialize single engine ops data.
        /// </summary>
        private void InitializeSingleEngineOpsData(FLTFile FLT,
            EFlightSpecification flightSpec,
            ref FlightSpecificationErrorResult errorResult)
        {
            // The whole single engine block runs only when at least one single engine airport is
            // listed. Sequences in an FLT file with no such airports are not read.
            if (FLT.SingleEngineOpsAirports != null && FLT.SingleEngineOpsAirports.Any())
            {
                var seOpsAirports = new List<SingleEngineOpsAirport>();

                foreach (var seOpsAirport in FLT.SingleEngineOpsAirports)
                {
                    var airportObject = GetAirportManagerInstance(flightSpec.DepartureTime).GetAirportByICAO(seOpsAirport.AirportIcaoCode);

                    if (airportObject != null)
                    {
                        // Glide range and safety margin are read as nautical miles. The safety
                        // altitude is the flight level times 100 in feet, so BasedOnFlightlevel
                        // 350 gives 35000 ft.
                        var seGlideRange = ASLength.Create(new NauticalMile(), seOpsAirport.SingleEngineGlideRange);
                        var safetyMargin = ASLength.Create(new NauticalMile(), seOpsAirport.SafetyMargin);
                        var safetyAltitude = ASLength.Create(new Feet(), seOpsAirport.BasedOnFlightlevel * 100);
                        seOpsAirports.Add(new SingleEngineOpsAirport(airportObject, seGlideRange, safetyAltitude, safetyMargin));
                    }
                    else
                    {
                        ASLogManager.Instance.GetLogger(typeof(MFlightFLTLoader)).WarningFormat("Unidentifiable single engine airport found, {0}, ignoring", seOpsAirport.ToFLTLine());
                    }
                }

                var opsSequences = new List<ISingleEngineOpsSequence>();
                // Sequences are converted in FLT order. A sequence whose type name doesn't parse
                // makes Enum.Parse throw, which ends the method before
                // DestinationSingleEngineOpsData is assigned.
                foreach (var opsSequence in FLT.SingleEngineOpsSequences)
                {
                    opsSequences.Add(ConvertSingleEngineOpsSequence(opsSequence));
                }

                // The data object holds only the airports that resolved, but every converted
                // sequence.
                flightSpec.DestinationSingleEngineOpsData =
                    new SingleEngineOpsData(seOpsAirports, opsSequences, "Single engine operations data retrieved from Crewbriefing flight");
                // The flight spec is attached to the new data object before RefreshAirportRanges
                // runs on the airport list that this object holds.
                flightSpec.DestinationSingleEngineOpsData.SetFlightSpecData(flightSpec);
                MSingleEngineOpsCalculator.RefreshAirportRanges(flightSpec.DestinationSingleEngineOpsData.SingleEngineOpsAirportList);
            }
        }

        /// <summary>
        /// Convert PPSFLTSEOpsSequence to SingleEngineOpsSequence
        /// </summary>
        private ISingleEngineOpsSequence ConvertSingleEngineOpsSequence(PPSFLTSEOpsSequence opsSequence)
        {
            // The values are passed latitude first, then longitude, for both the entry and exit
            // positions.
            var entryCoord = new ASSphereCoord2D(opsSequence.EntryLatitude, opsSequence.EntryLongitude);
            // The exit position is built from the exit latitude and longitude.
            var exitCoord = new ASSphereCoord2D(opsSequence.ExitLatitude, opsSequence.ExitLongitude);

            // The constructor takes the type, the entry position and both times. The exit position
            // is set afterwards through the object initializer.
            var seqObject = new SingleEngineOpsSequence(GetSequenceType(opsSequence.SequenceType), entryCoord, opsSequence.EntryTime, opsSequence.ExitTime)
            {
                ExitPosition = exitCoord
            };

            return seqObject;
        }

        /// <summary>
        /// Get sequence type object from string
        /// </summary>
        private SingleEngineOpsSequenceType GetSequenceType(string sequenceType)
        {
            // This Enum.Parse overload is case-sensitive. It throws ArgumentException for an
            // unknown name and ArgumentNullException for null. It also accepts numeric text, so
            // "2" yields the value 2 even if no member has that value.
            return (SingleEngineOpsSequenceType)Enum.Parse(typeof(SingleEngineOpsSequenceType), sequenceType);
        }

        /// <summary>
        /// Initialize aircraft, fmsfile and fuelburn and speed deviations.
        /// </summary>
        private void InitializeAircraft(FLTFile FLT,
            EFlightSpecification flightSpec,
            ref FlightSpecificationErrorResult errorResult)
        {
            // Aircraft, Register
            var aircraftObject = m_aircraftRepository.GetAircraft(FLT.AircraftId);
            // With no aircraft for the FLT id, the error code and a text naming the aircraft id
            // and user name are stored, and ErrorOccurred is set. The method then returns before
            // FMS, deviations and ETOPS circles are touched.
            if (aircraftObject != null)
            {
                // The state object is cast with as, so a state of another type leaves
                // AircraftState null rather than throwing.
                flightSpec.AircraftState = aircraftObject.CreateStateObject() as EAircraftState;
            }
            else
            {
                SetErrorResultErrorCodeAndErrorString(ref errorResult,
                    FlightSpecificationErrorCode.ErrorUnableToFindAircraftForUser,
                    string.Format(FlightSpecificationErrorTexts.ErrorUnableToFindAircraftForUser, FLT.AircraftId, m_user.UserName.UserName));
                errorResult.ErrorOccurred = true;
                return;
            }

            // Default FMS upload to true if the aircraft's FMS uploads flights by default
            if (flightSpec.Aircraft.FMS != null && flightSpec.Aircraft.FMS.UploadFlightsToFMSAsDefault)
                flightSpec.ShouldUploadFMS = true;

            // The FMS flag is applied in layers. The aircraft default may first set it to true. An
            // FLT value of "1" then sets it to true, but only if the aircraft has an FMS. Any
            // other non-empty value sets it to false, so "0" overrides a true default. An empty
            // value keeps the default.
            if (!string.IsNullOrEmpty(FLT.FMS))
            {
                if (FLT.FMS.Equals("1"))
                {
                    // In this case only a warning is logged, and ShouldUploadFMS keeps whatever
                    // the default step left.
                    if (flightSpec.Aircraft.FMS == null)
                    {
                        ASLogManager.Instance.GetLogger(typeof(MFlightFLTLoader)).Warning("Upload to FMS is true, but selected aircraft has no FMS definition");
                    }
                    else
                    {
                        flightSpec.ShouldUploadFMS = true;
                    }
                }
                else
                {
                    flightSpec.ShouldUploadFMS = false;
                }
            }

            // Aircraft speed and fuelburn deviation
            SetErrorResultErrorCodeAndErrorString(ref errorResult,
                FlightSpecificationErrorCode.ErrorParsingAircraftSpeedDeviation,
                FlightSpecificationErrorTexts.ErrorParsingAircraftSpeedDeviation);
            flightSpec.AircraftSpeedDeviation = string.IsNullOrEmpty(FLT.AircraftSpeedDeviation) ? flightSpec.AircraftSpeedDeviation :
                Convert.ToDouble(FLT.AircraftSpeedDeviation, CultureInfo.CreateSpecificCulture("en-GB"));

            SetErrorResultErrorCodeAndErrorString(ref errorResult,
                FlightSpecificationErrorCode.ErrorParsingAircraftFuelBurnDeviation,
                FlightSpecificationErrorTexts.ErrorParsingAircraftFuelBurnDeviation);
            // The fuel burn deviation follows the same rule: its own error code is stored first,
            // empty text keeps the current value, and the text is parsed with en-GB.
            flightSpec.AircraftFuelBurnDeviation = string.IsNullOrEmpty(FLT.AircraftFuelDevPct) ? flightSpec.AircraftFuelBurnDeviation :
                Convert.ToDouble(FLT.AircraftFuelDevPct, CultureInfo.CreateSpecificCulture("en-GB"));

            // This ETOPS error code stays in errorResult for the rest of the method, including the
            // certificate loop.
            SetErrorResultErrorCodeAndErrorString(ref errorResult,
                FlightSpecificationErrorCode.ErrorInitializingETOPSCircles,
                FlightSpecificationErrorTexts.ErrorInitializingETOPSCircles);

            // These flags become ShowOnCB for the three structural circles. They start false, so a
            // circle type absent from the FLT list is built but not shown on CB.
            bool showCriticalEngineOut = false;
            bool showCruiseEngineOut = false;
            bool showTransitionEngineOut = false;

            var criticalEngineOutCircles = FLT.ETOPSCirclesList;
            // The list of FLT circles only sets the three show flags and the custom circle. The
            // structural circles come from the aircraft certificates further down.
            if (criticalEngineOutCircles != null && criticalEngineOutCircles.Count() > 0)
            {
                foreach (PPSFLTETOPSCircle circle in criticalEngineOutCircles)
                {
                    // Types are matched by case-sensitive comparison with the enum member names. A
                    // Custom entry counts only if FlightDistance parses as an integer, read as
                    // nautical miles. A later valid Custom entry replaces an earlier one, and an
                    // unparseable distance is ignored without a log.
                    if (circle.TypeOfCircle.Equals(TypeOfETOPSCircle.Custom.ToString()))
                    {
                        int flightDistanceInt = 0;
                        if (int.TryParse(circle.FlightDistance, out flightDistanceInt))
                        {
                            var flightDitstance = ASLength.Create<NauticalMile>(flightDistanceInt);
                            flightSpec.ETOPSCircleCustom = new EETOPSCircle() { TypeOfCircle = TypeOfETOPSCircle.Custom, FlightDistance = flightDitstance, ShowOnCB = true, ShowOnMap = true };
                        }
                    }
                    if (circle.TypeOfCircle.Equals(TypeOfETOPSCircle.CriticalEngineOut.ToString()))
                    {
                        showCriticalEngineOut = true;
                    }
                    if (circle.TypeOfCircle.Equals(TypeOfETOPSCircle.Cruise.ToString()))
                    {
                        showCruiseEngineOut = true;
                    }
                    if (circle.TypeOfCircle.Equals(TypeOfETOPSCircle.Transition.ToString()))
                    {
                        showTransitionEngineOut = true;
                    }
                }
            }

            int etopsCount = 0;
            // A fresh dictionary replaces any previous one, so circles from an earlier call are
            // discarded. Keys are the certificate positions 0 to 2.
            flightSpec.ETOPSCirclesStructual = new Dictionary<int, IEETOPSCircle>();

            // Certificates are mapped by position: the first becomes CriticalEngineOut, the second
            // Cruise and the third Transition. Later certificates are counted but not added, and
            // fewer than three certificates give fewer entries. Each circle copies the
            // certificate's emergency distance and time.
            foreach (var certificate in (aircraftObject as EAircraft).GetEtopsCertificates())
            {
                if (etopsCount == 0)
                {
                    var eetopsCircle = new EETOPSCircle()
                    {
                        TypeOfCircle = TypeOfETOPSCircle.CriticalEngineOut,
                        FlightDistance = certificate.EmergencyFlightDistance,
                        FlightTime = certificate.EmergencyFlightTime.TimeSpan,
                        ShowOnCB = showCriticalEngineOut,
                        ShowOnMap = true
                    };

                    flightSpec.ETOPSCirclesStructual.Add(etopsCount, eetopsCircle);
                }

                if (etopsCount == 1)
                {
                    var eetopsCircle = new EETOPSCircle()
                    {
                        TypeOfCircle = TypeOfETOPSCircle.Cruise,
                        FlightDistance = certificate.EmergencyFlightDistance,
                        FlightTime = certificate.EmergencyFlightTime.TimeSpan,
                        ShowOnCB = showCruiseEngineOut,
                        ShowOnMap = true
                    };

                    flightSpec.ETOPSCirclesStructual.Add(etopsCount, eetopsCircle);
                }

                if (etopsCount == 2)
                {
                    var eetopsCircle = new EETOPSCircle()
                    {
                        TypeOfCircle = TypeOfETOPSCircle.Transition,
                        FlightDistance = certificate.EmergencyFlightDistance,
                        FlightTime = certificate.EmergencyFlightTime.TimeSpan,
                        ShowOnCB = showTransitionEngineOut,
                        ShowOnMap = true
                    };

                    flightSpec.ETOPSCirclesStructual.Add(etopsCount, eetopsCircle);
                }

                // The counter advances for every certificate. It is what ties each certificate's
                // position to its circle type above.
                etopsCount++;
            }
        }

        /// <summary>
        /// Initialize aircraft mass limits.
        /// </summary>
        private void InitializeAircraftMassLimits(FLTFile FLT,
            EFlightSpecification flightSpec,
            ref FlightSpecificationErrorResult errorResult)
        {
            // The takeoff limits are set first. The landing limits are skipped if ErrorOccurred is
            // set when the takeoff step returns.
            InitializeAircraftTakeOffMassLimit(FLT, flightSpec, ref errorResult);
            if (errorResult.ErrorOccurred)
            {
                return;
            }

            InitializeAircraftLandingMassLimit(FLT, flightSpec, ref errorResult);
        }

        private void InitializeAircraftTakeOffMassLimit(FLTFile FLT,
            EFlightSpecification flightSpec,
            ref FlightSpecificationErrorResult errorResult)
        {
            // Takeoff mass limit - Aircraft
            SetErrorResultErrorCodeAndErrorString(ref errorResult,
                FlightSpecificationErrorCode.ErrorInitializingTakeOffMassLimitStructural,
                FlightSpecificationErrorTexts.ErrorInitializingTakeOffMassLimitStructural);
            // The structural limit is reset to 0 lb and replaced by the type's maximum takeoff
            // mass only when both the aircraft and its type are known. A 0 lb value is left when
            // the type is unknown.
            flightSpec.TakeOffMassLimitStructural = ASMass.Create(0, new Pound());

            if (flightSpec.Aircraft != null && flightSpec.Aircraft.Type != null)
            {
                flightSpec.TakeOffMassLimitStructural = flightSpec.Aircraft.Type.MaxTakeOffMass;
            }

            // Takeoff mass limit - CB uploaded
            SetErrorResultErrorCodeAndErrorString(ref errorResult,
                FlightSpecificationErrorCode.ErrorInitializingTakeOffMassLimitCBUploaded,
                FlightSpecificationErrorTexts.ErrorInitializingTakeOffMassLimitCBUploaded);
            // Each optional limit is assigned only when the FLT text is non-null and
            // parsePPSDouble succeeds; otherwise the existing property on flightSpec is left
            // unchanged. Parsed values are taken as pounds.
            if (FLT.TakeOffMassLimit != null && parsePPSDouble(FLT.TakeOffMassLimit, out double takeOffMassLimitCBUploaded))
            {
                flightSpec.TakeOffMassLimitCBUploaded = ASMass.Create(takeOffMassLimitCBUploaded, new Pound());
            }

            // Takeoff mass limit - User specified
            SetErrorResultErrorCodeAndErrorString(ref errorResult,
                FlightSpecificationErrorCode.ErrorInitializingTakeOffMassLimitUserSpecified,
                FlightSpecificationErrorTexts.ErrorInitializingTakeOffMassLimitUserSpecified);
            if (FLT.TakeOffMassLimitUserSpecified != null && parsePPSDouble(FLT.TakeOffMassLimitUserSpecified, out double takeOffMassLimitUserSpecified))
            {
                flightSpec.TakeOffMassLimitUserSpecified = ASMass.Create(takeOffMassLimitUserSpecified, new Pound());
            }

            // Takeoff mass limit - Runway analysis
            SetErrorResultErrorCodeAndErrorString(ref errorResult,
                FlightSpecificationErrorCode.ErrorInitializingTakeOffMassLimitRunwayAnalysis,
                FlightSpecificationErrorTexts.ErrorInitializingTakeOffMassLimitRunwayAnalysis);
            if (FLT.TakeOffMassLimitRunwayAnalysis != null && parsePPSDouble(FLT.TakeOffMassLimitRunwayAnalysis, out double takeOffMassLimitRA))
            {
                flightSpec.TakeOffMassLimitRunwayAnalysis = ASMass.Create(takeOffMassLimitRA, new Pound());
            }

            // Takeoff mass limit - Driftdown analysis
            SetErrorResultErrorCodeAndErrorString(ref errorResult,
                FlightSpecificationErrorCode.ErrorInitializingTakeOffMassLimitDriftdownAnalysis,
                FlightSpecificationErrorTexts.ErrorInitializingTakeOffMassLimitDriftdownAnalysis);
            // The driftdown analysis value from the FLT file is stored as
            // TakeOffMassLimitEnrouteTerrainAnalysis.
            if (FLT.TakeOffMassLimitDriftdownAnalysis != null && parsePPSDouble(FLT.TakeOffMassLimitDriftdownAnalysis, out double takeOffMassLimitEDA))
            {
                flightSpec.TakeOffMassLimitEnrouteTerrainAnalysis = ASMass.Create(takeOffMassLimitEDA, new Pound());
            }
        }

        /// <summary>
        /// Initialize landing mass limits.
        /// </summary>
        private void InitializeAircraftLandingMassLimit(FLTFile FLT,
            EFlightSpecification flightSpec,
            ref FlightSpecificationErrorResult errorResult)
        {
            // Landing mass limit - Aircraft
            SetErrorResultErrorCodeAndErrorString(ref errorResult,
                FlightSpecificationErrorCode.ErrorInitializingLandingMassLimitStructural,
                FlightSpecificationErrorTexts.ErrorInitializingLandingMassLimitStructural);
            // This follows the same pattern as the takeoff structural limit: a 0 lb reset,
            // replaced by the type's maximum landing mass when the aircraft and type are known.
            flightSpec.LandingMassLimitStructural = ASMass.Create(0, new Pound());

            if (flightSpec.Aircraft != null && flightSpec.Aircraft.Type != null)
            {
                flightSpec.LandingMassLimitStructural = flightSpec.Aircraft.Type.MaxLandingMass;
            }

            // Landing mass limit - CB uploaded
            SetErrorResultErrorCodeAndErrorString(ref errorResult,
                FlightSpecificationErrorCode.ErrorInitializingLandingMassLimitCBUploaded,
                FlightSpecificationErrorTexts.ErrorInitializingLandingMassLimitCBUploaded);
            // The CB uploaded, user specified and runway analysis landing limits are each set only
            // on a non-null FLT value that parses. They are taken as pounds and otherwise left as
            // they were.
            if (FLT.LandingMassLimit != null && parsePPSDouble(FLT.LandingMassLimit, out double landingMassLimitCBUploaded))
            {
                flightSpec.LandingMassLimitCBUploaded = ASMass.Create(landingMassLimitCBUploaded, new Pound());
            }

            // Landing mass limit - User specified
            SetErrorResultErrorCodeAndErrorString(ref errorResult,
                 FlightSpecificationErrorCode.ErrorInitializingLandingMassLimitUserSpecified,
                 FlightSpecificationErrorTexts.ErrorInitializingLandingMassLimitUserSpecified);
            if (FLT.LandingMassLimitUserSpecified != null && parsePPSDouble(FLT.LandingMassLimitUserSpecified, out double landingMassLimitUserSpecified))
            {
                flightSpec.LandingMassLimitUserSpecified = ASMass.Create(landingMassLimitUserSpecified, new Pound());
            }

            // Landing mass limit - Runway analysis
            SetErrorResultErrorCodeAndErrorString(ref errorResult,
                 FlightSpecificationErrorCode.ErrorInitializingLandingMassLimitRunwayAnalysis,
                 FlightSpecificationErrorTexts.ErrorInitializingLandingMassLimitRunwayAnalysis);
            // The landing side reads no driftdown limit; runway analysis is the last landing limit
            // taken from the FLT file.
            if (FLT.LandingMassLimitRunwayAnalysis != null && parsePPSDouble(FLT.LandingMassLimitRunwayAnalysis, out double landingMassLimitRA))
            {
                flightSpec.LandingMassLimitRunwayAnalysis = ASMass.Create(landingMassLimitRA, new Pound());
            }
        }

        #endregion
    }
}
