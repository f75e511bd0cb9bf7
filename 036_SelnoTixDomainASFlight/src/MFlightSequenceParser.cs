/*
 * Turns a line-based flight log string into an EFlightSequence of typed navigation events;
 * subclasses implement doParse, and this base class supplies the stage parsers and event builders
 * available to it. Each stage parser reads lines from the front of one shared List<string>,
 * removes each line it consumes, and returns at the first line that belongs to another stage or
 * procedure, so take-off, cruise and landing are meant to run in that order over the same list. A
 * line's Procedure field (1 for SID, 2 for STAR, anything else Normal) decides which pass claims
 * it. The last event built is threaded through by ref so the next pass can link phase and
 * procedure changes to it. Parsed events after the ramp carry the initial fuel mass minus the
 * line's accumulated fuel, timed at departure plus accumulated time, and DoParse finally stamps
 * the PPS version and spreads out duplicate entry times.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using SelnoTix.Domain.ASFlight.Entity.FlightEvent;
using SelnoTix.Domain.ASFlight.Entity.FlightSequence.FlightPhase;
using SelnoTix.Domain.ASFlight.FlightCalculation;
using SelnoTix.Domain.ASFlight.FlightEvent;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.FlightPhase;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASAviationCodes.ICAO;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Length;

namespace SelnoTix.Domain.ASFlight
{
    /// <summary>
    /// Holds the flight specification, whose departure time dates every event, and the flight log,
    /// which supplies the initial fuel mass; both are fixed at construction and shared by every
    /// parse on this instance.
    /// </summary>
    public abstract class MFlightSequenceParser : IFlightSequenceParser
    {
        // FlightSpecification must not be null
        private readonly EFlightSpecification m_FlightSpecification;
        /// <summary>
        /// Read by the event builders for DepartureTime; each parsed line's accumulated time is
        /// added to it to give the event's entry time.
        /// </summary>
        protected EFlightSpecification flightSpec
        {
            get { return m_FlightSpecification; }
        }

        //FlightLog must not be null
        private readonly IFlightLog m_FlightLog;
        /// <summary>
        /// Source of initialFuelMass; only an EFlightLog instance or the log's aircraft ramp state
        /// fuel tanks are consulted.
        /// </summary>
        protected IFlightLog flightLog
        {
            get { return m_FlightLog; }
        }

        /// <summary>
        /// Rejects a null specification or log by wrapping an ArgumentNullException in an
        /// ASFlightParserException, so the two getters above never return null once an instance
        /// exists.
        /// </summary>
        protected MFlightSequenceParser(EFlightSpecification flightSpec, IFlightLog flightLog)
        {
            if (flightSpec == null || flightLog == null)
            {
                throw new ASFlightParserException("Invalid flightspecification or flightlog object while creating sequence parser.",
                                                  new ArgumentNullException());
            }

            m_FlightSpecification = flightSpec;
            m_FlightLog = flightLog;
        }

        /// <summary>
        /// Returns false with retVal null for null or empty input. Otherwise returns true when
        /// doParse produced a sequence and no entry-time clash outlasted the one-second nudging
        /// below; type is handed to doParse unchanged.
        /// </summary>
        public virtual bool DoParse(string flightSequenceString,
                                    out EFlightSequence retVal,
                                    PPSCalcFlightLogType type)
        {
            if (string.IsNullOrEmpty(flightSequenceString))
            {
                retVal = null;
                return false;
            }

            // A null result here skips the version and time handling and yields false.
            retVal = doParse(flightSequenceString, type);
            if (retVal != null && retVal.NavEvents != null)
            {
                // The version is read from the raw input string rather than from what doParse
                // built.
                retVal.PPSVersion = GetPPSVersion(flightSequenceString);
                // Entry times already claimed by earlier events; events are visited in NavEvents
                // order, so an earlier event keeps its time and later ones are pushed back.
                var timeEntries = new HashSet<DateTime>();
                foreach (IEFlightNavEvent navEvent in retVal.NavEvents)
                {
                    int count = 0;
                    // Shifts a clashing event forward one second at a time, mutating it in place.
                    // Example: three events all at 10:00:00 end up at 10:00:00, 10:00:01 and
                    // 10:00:02. An event moves at most 30 seconds; the 31st shift fails the whole
                    // parse, and events already shifted keep their new times.
                    while (timeEntries.Contains(navEvent.EntryTime))
                    {
                        navEvent.EntryTime = navEvent.EntryTime.AddSeconds(1);

                        count++;
                        if (count > 30)
                        {
                            retVal = null;
                            return false;
                        }
                    }
                    timeEntries.Add(navEvent.EntryTime);
                }
            }

            return retVal != null;
        }

        #region Main PPS Log elements parsing

        /// <summary>
        /// Implemented by subclasses to build the sequence from the raw string; a null result makes
        /// DoParse return false.
        /// </summary>
        protected abstract EFlightSequence doParse(string flightSequenceString, PPSCalcFlightLogType type);

        /// <summary>
        /// Returns the second ';'-separated field of the first non-empty line, or null when the
        /// input is null, has no lines, or the first line has no ';'. Example: a first line "A;B;C"
        /// gives "B".
        /// </summary>
        private static string GetPPSVersion(string flightSequenceString)
        {
            string ppsVersion = null;
            if (flightSequenceString != null)
            {
                List<string> elements = GetFlightSequenceElementsFromString(flightSequenceString);
                if (elements.Count > 0)
                {
                    List<string> rampElements = elements[0].Split(';').ToList();
                    if (rampElements.Count > 1)
                    {
                        // Trim('\r') strips carriage returns left on the field when lines end in
                        // "\r\n" but the split below ran on '\n' alone.
                        ppsVersion = rampElements[1].Trim('\r');
                    }
                }
            }
            return ppsVersion;
        }

        /// <summary>
        /// Splits on each character of Environment.NewLine separately and drops empty entries, so
        /// blank lines produce no elements; null or empty input gives an empty list.
        /// </summary>
        private static List<string> GetFlightSequenceElementsFromString(string flightSequenceString)
        {
            List<string> elements = new List<string>();
            if (string.IsNullOrEmpty(flightSequenceString)) return elements;

            elements = flightSequenceString.Split(Environment.NewLine.ToCharArray(),
                                                  StringSplitOptions.RemoveEmptyEntries).ToList();

            return elements;
        }

        #endregion

        #region Parser methods



        /// <summary>
        /// Copies one parsed log line onto an already constructed event and returns that same
        /// instance, which lets the creators cast the result back to the subtype they built.
        /// Lengths are wrapped as nautical miles and fuel figures as pounds.
        /// </summary>
        protected virtual EFlightNavEvent assignProperties(EFlightNavEvent flightEvent, FFlightLogElementData data)
        {
            flightEvent.Index = data.Index;
            flightEvent.EntryFuelState.FlightTime = data.AccumulatedTime;

            // Built from the same latitude, longitude and flight level that the event creators
            // pass to the event constructors; this copy goes into NAVPosition.
            ASSphereCoord3D<double, int> position = new ASSphereCoord3D<double, int>(data.WaypointLatitude,
                                                                                    data.WaypointLongitude,
                                                                                    data.FlightLevel);

            EFlightWayPointData wpData = new EFlightWayPointData(data.WaypointId,
                             data.WaypointName,
                             data.WaypointType,
                             data.WaypointVariation,
                             data.WaypointFrequency,
                             data.MSA);

            EFlightAirwayData airwayData = new EFlightAirwayData(data.AirwayId,
                                                                 data.AirwayCourse,
                                                                 data.AirwayMinFL,
                                                                 data.AirwayMaxFL,
                                                                 data.AirwayCruiseTable,
                                                                 data.AirwayCompulsaryPoint);

            // Weather values are copied as-is; no unit conversion is applied to them.
            EFlightMetrologicalData metrologicalData = new EFlightMetrologicalData
            {
                ISA = data.ISA,
                Temperature = data.Temperature,
                Turbulence = data.Turbulence,
                WindCorrection = data.WindCorrection,
                WindDirection = data.WindDirection,
                WindVelocity = data.WindVelocity
            };

            flightEvent.AccumulatedCALVELIADistance = ASLength.Create<NauticalMile>(data.AccumulatedCALVELIADistance);
            flightEvent.FuelFlow = ASMass.Create<Pound>(data.FuelFlow);
            flightEvent.MinimumRequiredFuel = ASMass.Create<Pound>(data.MinimumRequiredFuel);
            flightEvent.MinimumRequiredFuelIncludingContingency = ASMass.Create<Pound>(data.MinimumRequiredContingencyFuel);
            flightEvent.TrueAirSpeed = data.TrueAirSpeed;
            flightEvent.GroundSpeed = data.GroundSpeed;
            flightEvent.MagneticHeading = data.MagneticHeading;
            flightEvent.TrueHeading = data.TrueHeading;
            flightEvent.MagneticTrak = data.MagneticTrak;
            flightEvent.TrueTrack = data.TrueTrack;
            flightEvent.MetrologicalData = metrologicalData;

            EFlightPosition eFlightPosition = null;
            ICAOFir firCode = null, fromFir = null, toFir = null;
            // Each FIR code is kept only when VerifyICAOFirCode accepts it; a code that fails
            // verification leaves its variable null.
            if (ICAOFir.VerifyICAOFirCode(data.FIR))
            {
                firCode = new ICAOFir(data.FIR);
            }
            if (ICAOFir.VerifyICAOFirCode(data.CalculatedFromFIR))
            {
                fromFir = new ICAOFir(data.CalculatedFromFIR);
            }
            if (ICAOFir.VerifyICAOFirCode(data.CalculatedToFIR))
            {
                toFir = new ICAOFir(data.CalculatedToFIR);
            }
            // Compares the raw FIR strings, not the verified codes: any difference, including
            // between two strings that both failed verification, gives a FIR-crossing position
            // whose from and to FIRs may be null, while equal strings give a plain position.
            if (data.CalculatedFromFIR != data.CalculatedToFIR)
            {
                eFlightPosition = new EFlightFIRCrossingPosition(firCode, fromFir, toFir,
                                                                 wpData, airwayData, data.CalculatedCourse, position);
            }
            else
            {
                eFlightPosition = new EFlightPosition(firCode, wpData, airwayData, data.CalculatedCourse, position);
            }

            flightEvent.NAVPosition = eFlightPosition;
            flightEvent.AccumulatedDistance = ASLength.Create<NauticalMile>(data.AccumulatedDistance);

            // Procedure 1 sets the SID flag and 2 the STAR flag; only the else branch writes
            // ProcValue, so for SID and STAR lines the value set by the event constructor is kept,
            // and neither flag is cleared here.
            if (data.Procedure == 1)
            {
                flightEvent.IsSIDProcedure = true;
            }
            else if (data.Procedure == 2)
            {
                flightEvent.IsSTARProcedure = true;
            }
            else
            {
                flightEvent.ProcValue = FlightEventProcedure.Normal;
            }

            return flightEvent;
        }

        /// <summary>
        /// Consumes the ramp line, then take-off lines, then climb lines from the front of the list
        /// and files them in a new takeOffSequence, with phase-change entries at the stage
        /// boundaries. Returns false only when parseRampPhase fails, otherwise true.
        /// </summary>
        protected virtual bool parseTakeoffSequence(ref List<string> flightSequenceElements,
                                                    ref ETakeoffEventSequence takeOffSequence)
        {
            ETakeoffFuelState tOState = null;

            takeOffSequence = new ETakeoffEventSequence();

            // Captured before parseRampPhase removes it, so the synthesized take-off event below
            // can still draw its properties from the ramp line.
            string firstEvent = flightSequenceElements.FirstOrDefault();

            EFlightRampEvent rampEvent = null;
            if (!parseRampPhase(ref flightSequenceElements, out rampEvent))
            {
                return false;
            }

            if (rampEvent != null)
            {
                // Filed under RampPhase; a blank first line yields a null ramp event and the
                // sequence then has no ramp entry.
                takeOffSequence.Add(new EFlightPhase(FlightPhaseCode.RampPhase), rampEvent);
            }

            List<EFlightNavEvent> takeOffEvents = new List<EFlightNavEvent>();
            if (parseTakeOffPhase(ref flightSequenceElements, ref takeOffEvents))
            {
                if (takeOffEvents.Count > 0)
                {
                    if (rampEvent != null)
                    {
                        // Links ramp to the first take-off event; addPhaseChange adds an entry
                        // only if the two phase codes differ.
                        addPhaseChange(takeOffSequence, rampEvent, takeOffEvents.First());
                    }

                    foreach (var evt in takeOffEvents)
                    {
                        takeOffSequence.Add(new EFlightPhase(FlightPhaseCode.TakeOffPhase), evt);
                    }
                }
                else
                {
                    // No take-off lines were found, so one take-off event is synthesized 30
                    // seconds after the ramp exit, at the ramp position and procedure, with 98% of
                    // the ramp event's initial fuel mass. Example: 20,000 lb at ramp gives 19,600
                    // lb at take-off.
                    tOState = new ETakeoffFuelState
                    {
                        FlightTime = new TimeSpan(0, 0, 30), //Timespan must not be less than 1 or greater than 60
                        TakeoffFuelMass = rampEvent.EntryFuelState.GetInitialFuelMass() * .98 //Equals RampMass 
                    };

                    EFlightNavEvent takeOffEvent = new EFlightNavEvent(rampEvent.ExitTime + tOState.FlightTime,
                                                                       rampEvent.Position,
                                                                       tOState,
                                                                       rampEvent.ProcValue,
                                                                       new EFlightPhase(FlightPhaseCode.TakeOffPhase));

                    // When the ramp line parses as FFlightLogElementData, assignProperties copies
                    // its waypoint, airway, weather, speed, distance and fuel figures onto the
                    // synthesized event.
                    if (!string.IsNullOrEmpty(firstEvent))
                    {
                        FFlightLogElementData data = null;
                        FFlightLogElementData.TryParse(firstEvent, out data);

                        if (data != null)
                        {
                            assignProperties(takeOffEvent, data);
                        }
                    }

                    if (takeOffEvent != null)
                    {
                        addPhaseChange(takeOffSequence, rampEvent, takeOffEvent);
                        takeOffSequence.Add(new EFlightPhase(FlightPhaseCode.TakeOffPhase), takeOffEvent);
                    }
                }
            }

            //Climb
            List<EFlightNavEvent> climbEvents = new List<EFlightNavEvent>();
            // Climb lines are parsed whether or not take-off lines were found, starting where the
            // take-off pass stopped.
            if (parseClimbPhase(ref flightSequenceElements, ref climbEvents) &&
                climbEvents.Count > 0)
            {
                // Climb links back to the last parsed take-off event or else to the ramp; a
                // synthesized take-off event is not in takeOffEvents, so in that case the link
                // comes from the ramp.
                if (takeOffEvents.Count > 0)
                {
                    addPhaseChange(takeOffSequence, takeOffEvents.Last(), climbEvents.First());
                }
                else if (rampEvent != null)
                {
                    addPhaseChange(takeOffSequence, rampEvent, climbEvents.First());
                }

                foreach (var evt in climbEvents)
                {
                    takeOffSequence.Add(new EFlightPhase(FlightPhaseCode.ClimbPhase), evt);
                }
            }

            return true;
        }

        /// <summary>
        /// Runs up to three passes over the front of the list: SID lines only when previousEvent is
        /// SID-flagged, then normal lines, then STAR lines only when the event left in
        /// previousEvent is STAR-flagged. previousEvent goes by ref into each pass and comes back
        /// as the last event built, which decides whether the later STAR pass runs. Always returns
        /// true.
        /// </summary>
        protected virtual bool parseCruiseSequence(EFlightEvent previousEvent,
                                                    ref List<string> flightSequenceElements,
                                                    ref ECruiseStageEventSequence cruiseSequence)
        {
            // flightEvent is the last event used as a phase-change source; it starts as the
            // incoming event and advances only while non-null, so if previousEvent is not an
            // EFlightInstantEvent no phase changes are added anywhere in this sequence.
            EFlightInstantEvent flightEvent = previousEvent as EFlightInstantEvent;
            cruiseSequence = new ECruiseStageEventSequence();

            List<EFlightEvent> cruiseEvents = null;
            if (previousEvent != null && previousEvent.IsSIDProcedure)
            {
                List<EFlightEvent> cruiseSIDEvents = new List<EFlightEvent>();
                if (parseCruiseSIDProcedure(ref flightSequenceElements, ref cruiseSIDEvents, ref previousEvent))
                {
                    if (cruiseSIDEvents.Count > 0)
                    {
                        // The first link runs from the incoming event to the first SID event;
                        // flightEvent then jumps to the last SID event, so the loop compares each
                        // event's ProcValue with that one and links only where procedures differ
                        // and, inside addPhaseChange, phase codes differ too.
                        if (flightEvent != null)
                        {
                            addPhaseChange(cruiseSequence, flightEvent, cruiseSIDEvents.First());
                            flightEvent = cruiseSIDEvents.Last() as EFlightInstantEvent;
                        }

                        foreach (var evt in cruiseSIDEvents)
                        {
                            if (flightEvent != null)
                            {
                                if (flightEvent.ProcValue != evt.ProcValue)
                                {
                                    addPhaseChange(cruiseSequence, flightEvent, evt);
                                    flightEvent = evt as EFlightInstantEvent;
                                }
                            }
                            // Each event is filed under its own phase, so one cruise sequence can
                            // hold several phase codes.
                            cruiseSequence.Add(evt.Phase, evt);
                        }
                    }
                }
            }

            // The normal pass runs whether or not the SID pass did, starting at the first line the
            // SID pass left in the list.
            cruiseEvents = new List<EFlightEvent>();
            if (parseCruiseProcedure(ref flightSequenceElements, ref cruiseEvents, ref previousEvent) &&
                cruiseEvents.Count > 0)
            {
                if (flightEvent != null)
                {
                    // Same linking scheme as the SID block: incoming or last SID event to the
                    // first normal event, then later links only at procedure changes.
                    addPhaseChange(cruiseSequence, flightEvent, cruiseEvents.First());
                    flightEvent = cruiseEvents.Last() as EFlightInstantEvent;
                }

                foreach (var evt in cruiseEvents)
                {
                    if (flightEvent != null)
                    {
                        if (flightEvent.ProcValue != evt.ProcValue)
                        {
                            addPhaseChange(cruiseSequence, flightEvent, evt);
                            flightEvent = evt as EFlightInstantEvent;
                        }
                    }
                    cruiseSequence.Add(evt.Phase, evt);
                }
            }

            // Tested on previousEvent as updated by the earlier passes, not on the event the
            // method was called with.
            if (previousEvent != null && previousEvent.IsSTARProcedure)
            {
                List<EFlightEvent> cruiseSTAREvents = new List<EFlightEvent>();
                if (parseCruiseSTARProcedure(ref flightSequenceElements, ref cruiseSTAREvents, ref previousEvent) &&
                    cruiseSTAREvents.Count > 0)
                {
                    if (flightEvent != null)
                    {
                        addPhaseChange(cruiseSequence, flightEvent, cruiseSTAREvents.First());
                        flightEvent = cruiseSTAREvents.Last() as EFlightInstantEvent;
                    }

                    foreach (var evt in cruiseSTAREvents)
                    {
                        if (flightEvent != null)
                        {
                            if (flightEvent.ProcValue != evt.ProcValue)
                            {
                                addPhaseChange(cruiseSequence, flightEvent, evt);
                                flightEvent = evt as EFlightInstantEvent;
                            }
                        }
                        cruiseSequence.Add(evt.Phase, evt);
                    }
                }
            }

            return true;
        }

        /// <summary>
        /// Builds the landing stage from normal lines unless the incoming event is STAR-flagged,
        /// then from STAR lines when the latest event is STAR-flagged, and finally puts a landing
        /// event ahead of an on-block arrival that lacks one. Always returns true.
        /// </summary>
        protected virtual bool parseLandingSequence(EFlightEvent previousEvent,
                                                    ref List<string> flightSequenceElements,
                                                    ref ELandingStageEventSequence landingSequence)
        {
            ELandingFuelState lState = null;

            EFlightInstantEvent flightEvent = previousEvent as EFlightInstantEvent;
            landingSequence = new ELandingStageEventSequence();

            // The incoming event, kept unchanged as the source of the synthesized landing phase
            // change below.
            EFlightInstantEvent prevLandingPhase = flightEvent;

            // After this pass previousEvent is the last normal landing event, which decides
            // whether the STAR pass runs.
            if (previousEvent == null || !previousEvent.IsSTARProcedure)
            {
                List<EFlightEvent> landingNORMALEvents = new List<EFlightEvent>();
                if (parseLandingNORMALProcedure(ref flightSequenceElements, ref landingNORMALEvents, ref previousEvent) &&
                    landingNORMALEvents.Count > 0)
                {
                    foreach (var evt in landingNORMALEvents)
                    {
                        if (flightEvent != null)
                        {
                            // Here a link is added on a change of phase code, for example descend
                            // to landing, rather than on a change of procedure as in cruise.
                            if (flightEvent.Phase.PhaseCode != evt.Phase.PhaseCode)
                            {
                                addPhaseChange(landingSequence, flightEvent, evt);
                                flightEvent = evt as EFlightInstantEvent;
                            }
                        }
                        landingSequence.Add(evt.Phase, evt);
                    }

                    previousEvent = landingNORMALEvents.Last();
                }
            }

            if (previousEvent != null && previousEvent.IsSTARProcedure)
            {
                List<EFlightEvent> landingSTAREvents = new List<EFlightEvent>();
                if (parseLandingSTARProcedure(ref flightSequenceElements, ref landingSTAREvents, ref previousEvent) &&
                    landingSTAREvents.Count > 0)
                {
                    if (flightEvent != null)
                    {
                        // parseLandingSTARProcedure already puts phase-change events between its
                        // own events; this adds the link from the earlier stage into the first
                        // STAR event.
                        addPhaseChange(landingSequence, flightEvent, landingSTAREvents.First());
                        flightEvent = landingSTAREvents.Last() as EFlightInstantEvent;
                    }

                    foreach (var evt in landingSTAREvents)
                    {
                        if (flightEvent != null)
                        {
                            if (flightEvent.Phase != evt.Phase)
                            {
                                addPhaseChange(landingSequence, flightEvent, evt);
                                flightEvent = evt as EFlightInstantEvent;
                            }
                        }
                        landingSequence.Add(evt.Phase, evt);
                    }
                }
            }

            // Check for landing and/or ondblock entry
            if (landingSequence.Sequence.Count > 0)
            {
                // An on-block event without a landing event triggers a synthesized landing event
                // 30 seconds before on-block, at the on-block position and procedure, with 102% of
                // on-block fuel. Example: 10,000 lb at on-block gives 10,200 lb at landing.
                if (!landingSequence.ContainsKey(FlightPhaseCode.LandingPhase) && landingSequence.ContainsKey(FlightPhaseCode.OnBlockPhase))
                {
                    EFlightOnBlockEvent tmpEOnBlockEvent = landingSequence.GetEvent(new EFlightPhase(FlightPhaseCode.OnBlockPhase)) as EFlightOnBlockEvent;
                    if (tmpEOnBlockEvent != null)
                    {
                        lState = new ELandingFuelState();
                        // The landing flight time is on-block's minus 30 seconds, so an on-block
                        // flight time of 2:10:00 gives 2:09:30.
                        lState.FlightTime = tmpEOnBlockEvent.EntryFuelState.FlightTime - new TimeSpan(0, 0, 30);
                        lState.LandingFuelMass = tmpEOnBlockEvent.EntryFuelState.GetInitialFuelMass() * 1.02;


                        EFlightNavEvent landingEvent = new EFlightNavEvent(tmpEOnBlockEvent.EntryTime - new TimeSpan(0, 0, 30),
                                                                           tmpEOnBlockEvent.Position,
                                                                           lState,
                                                                           tmpEOnBlockEvent.ProcValue,
                                                                           new EFlightPhase(FlightPhaseCode.LandingPhase));

                        if (landingEvent != null)
                        {
                            // Looks for the first phase change into on-block that does not come
                            // from landing; for it, inserts a LandingPhase change from a copy of
                            // the incoming event to the synthesized landing event and stops
                            // looking.
                            foreach (var sequenceElement in landingSequence.Sequence)
                            {
                                if (sequenceElement.Item2 is EFlightPhaseChangeEvent)
                                {
                                    EFlightPhaseChangeEvent evt = sequenceElement.Item2 as EFlightPhaseChangeEvent;
                                    if (evt != null && evt.Phase != null && evt.Phase.PhaseCode == FlightPhaseCode.OnBlockPhase &&
                                        evt.PreviousPhase.PhaseCode != FlightPhaseCode.LandingPhase)
                                    {
                                        // The copy takes prevLandingPhase's entry time, position,
                                        // entry fuel state, procedure and phase.
                                        EFlightNavEvent beforeLandingEvent = new EFlightNavEvent(prevLandingPhase.EntryTime,
                                                                                                 prevLandingPhase.Position,
                                                                                                 (EFuelState)prevLandingPhase.EntryFuelState,
                                                                                                 prevLandingPhase.ProcValue,
                                                                                                 (EFlightPhase)prevLandingPhase.Phase);

                                        // Count - 1 is evaluated at each call, so when this branch
                                        // runs the Add below receives an index one higher than
                                        // this one.
                                        landingSequence.Add(new EFlightPhase(FlightPhaseCode.LandingPhase), new EFlightPhaseChangeEvent(beforeLandingEvent, landingEvent), landingSequence.Sequence.Count - 1);
                                        break;
                                    }
                                }
                            }
                            // Added whether or not the loop found a phase change to replace.
                            landingSequence.Add(new EFlightPhase(FlightPhaseCode.LandingPhase), landingEvent, landingSequence.Sequence.Count - 1);
                        }
                    }
                }
            }

            return true;
        }

        /// <summary>
        /// Parses the first list element as the ramp line and removes it on success. First() throws
        /// on an empty list; a null or empty first element yields a null ramp event and true with
        /// nothing removed. Fails only when the line parser reports failure and leaves data or
        /// phase null; a reported failure with both filled in is still used.
        /// </summary>
        protected virtual bool parseRampPhase(ref List<string> flightSequenceElements,
                                              out EFlightRampEvent rampEvent)
        {
            EFlightPhase phase = null;
            string firstSequenceElement = flightSequenceElements.First();
            if (string.IsNullOrEmpty(firstSequenceElement))
            {
                rampEvent = null;
                return true;
            }

            MFlightSequenceStringParser parser = new MFlightSequenceStringParser(firstSequenceElement);

            FFlightLogElementData data = null;
            if (!parser.ParseTakeoffStageEvent(firstSequenceElement, out phase, out data))
            {
                if (data == null || phase == null)
                {
                    rampEvent = null;
                    return false;
                }
            }

            // The first line is always treated as the ramp, whatever phase the line parser
            // reported.
            if (phase.PhaseCode != FlightPhaseCode.RampPhase)
            {
                phase.PhaseCode = FlightPhaseCode.RampPhase;
            }

            //IN CASE TOD == TOC ProcedureSTAR will be assigned
            if (data.Procedure == 2)
            {
                data.Procedure = 1;
            }

            rampEvent = createRampEvent(flightSpec.DepartureTime, data);

            // createRampEvent as defined here never returns null; an override that does turns into
            // a fatal ASFlightPhaseParserException.
            if (rampEvent == null)
            {
                throw new ASFlightPhaseParserException(Utility.ASErrorHandling.SeverityLevel.Fatal,
                                                        "parseRampPhase",
                                                        firstSequenceElement,
                                                        "Unable to create ramp event data.",
                                                        null);
            }

            // The ramp line is consumed only at this point, so a throw above leaves the list
            // unchanged.
            flightSequenceElements.RemoveAt(0);

            return true;
        }

        /// <summary>
        /// Consumes leading take-off lines in order, stopping at a blank element or at the first
        /// line whose phase is not take-off, which stays in the list for the climb pass. A
        /// procedure change between consecutive take-off events puts an EFlightProcedureChangeEvent
        /// ahead of the new event. A line the parser cannot fill in sets takeOffEvents to null and
        /// returns false.
        /// </summary>
        protected virtual bool parseTakeOffPhase(ref List<string> flightSequenceElements,
                                                 ref List<EFlightNavEvent> takeOffEvents)
        {
            // The starting value is never compared: firstEvaluation skips the check for the first
            // event.
            FlightEventProcedure prevProcValue = FlightEventProcedure.SID;

            bool firstEvaluation = true;

            int nonParsedEvents = 0;

            EFlightPhase phase = null;

            while (flightSequenceElements.Count > 0)
            {
                string sequenceElement = flightSequenceElements.First();

                if (string.IsNullOrEmpty(sequenceElement)) return true;
                
                MFlightSequenceStringParser parser = new MFlightSequenceStringParser(sequenceElement);

                FFlightLogElementData data = null;
                EFlightNavEvent navEvent = null;

                if (!parser.ParseTakeoffStageEvent(sequenceElement, out phase, out data))
                {
                    if (data == null || phase == null)
                    {
                        takeOffEvents = null;
                        return false;
                    }
                }

                // Stops at the first non-take-off line without removing it, so climb parsing
                // starts there.
                if (phase.PhaseCode != FlightPhaseCode.TakeOffPhase) return true;

                navEvent = createTakeOffEvent(data);

                if (navEvent != null)
                {
                    if (firstEvaluation == false)
                    {
                        if (prevProcValue != navEvent.ProcValue)
                        {
                            takeOffEvents.Add(createProcedureChangeEvent(navEvent, prevProcValue));
                        }
                    }
                    else
                    {
                        firstEvaluation = false;
                    }

                    if (navEvent != null)
                    {
                        takeOffEvents.Add(navEvent);

                        // A line is removed only after its event has been added.
                        flightSequenceElements.RemoveAt(0);
                        prevProcValue = navEvent.ProcValue;
                    }
                }
                else
                {
                    nonParsedEvents++;
                    // Both operands are ints, so the quotient is truncated before comparison with
                    // .5: 6 misses against 4 events gives 1 and fails, 6 against 7 gives 0 and
                    // carries on.
                    if (nonParsedEvents > 5 &&
                        (nonParsedEvents / takeOffEvents.Count) >= .5)
                    {
                        return false;
                    }
                }
            }

            return true;
        }

        /// <summary>
        /// Same loop as parseTakeOffPhase for climb lines, except that a line the parser rejects
        /// ends the pass with false only if its phase is a take-off stage phase, and with true
        /// otherwise; climbEvents keeps what was gathered so far.
        /// </summary>
        protected virtual bool parseClimbPhase(ref List<string> flightSequenceElements,
                                               ref List<EFlightNavEvent> climbEvents)
        {
            FlightEventProcedure prevProcValue = FlightEventProcedure.SID;

            bool firstEvaluation = true;

            int nonParsedEvents = 0;

            EFlightPhase phase = null;

            while (flightSequenceElements.Count > 0)
            {
                string sequenceElement = flightSequenceElements.First();

                if (string.IsNullOrEmpty(sequenceElement)) return true;
                
                MFlightSequenceStringParser parser = new MFlightSequenceStringParser(sequenceElement);

                FFlightLogElementData data = null;
                EFlightNavEvent navEvent = null;

                if (!parser.ParseTakeoffStageEvent(sequenceElement, out phase, out data))
                {
                    return !EFlightStage.IsTakeoffPhase(phase);
                }

                // The first non-climb line, such as a cruise line, ends the pass and stays in the
                // list.
                if (phase.PhaseCode != FlightPhaseCode.ClimbPhase) return true;

                navEvent = createClimbEvent(data);

                if (navEvent != null)
                {
                    if (firstEvaluation == false)
                    {
                        if (prevProcValue != navEvent.ProcValue)
                        {
                            climbEvents.Add(createProcedureChangeEvent(navEvent, prevProcValue));
                        }
                    }
                    else
                    {
                        firstEvaluation = false;
                    }

                    if (navEvent != null)
                    {
                        climbEvents.Add(navEvent);

                        flightSequenceElements.RemoveAt(0);
                        prevProcValue = navEvent.ProcValue;
                    }
                }
                else
                {
                    nonParsedEvents++;
                    if (nonParsedEvents > 5 &&
                        (nonParsedEvents / climbEvents.Count) >= .5)
                    {
                        return false;
                    }
                }
            }

            return true;
        }

        /// <summary>
        /// Consumes SID-flagged (Procedure 1) cruise lines, returning true at the first blank,
        /// non-SID or non-cruise-phase line, each of which stays in the list. Lines that give no
        /// event are still removed and counted as misses; the pass fails once misses exceed 10 and,
        /// by integer division, reach the event count plus one. Example: 11 misses with 9 events
        /// gives 11/10 = 1 &gt; .5 and fails; 11 with 11 events gives 0 and continues.
        /// </summary>
        protected virtual bool parseCruiseSIDProcedure(ref List<string> flightSequenceElements,
                                                       ref List<EFlightEvent> cruiseSequence,
                                                       ref EFlightEvent previousEvent)
        {
            FlightEventProcedure prevProcValue = FlightEventProcedure.SID;

            bool firstEvaluation = true;

            int nonParsedEvents = 0;

            EFlightPhase phase = null;

            while (flightSequenceElements.Count > 0)
            {
                string sequenceElement = flightSequenceElements.First();

                if (string.IsNullOrEmpty(sequenceElement)) return true;
                
                MFlightSequenceStringParser parser = new MFlightSequenceStringParser(sequenceElement);

                FFlightLogElementData data = null;
                EFlightNavEvent navEvent = null;

                // A rejected line with a phase ends the pass, successfully unless that phase is a
                // cruise phase; one with neither phase nor data fails the pass; one with data but
                // no phase is counted as a miss and dropped.
                if (!parser.ParseCruiseStageEvent(sequenceElement, out phase, out data))
                {
                    if (phase != null)
                    {
                        return !EFlightStage.IsCruisePhase(phase);
                    }
                    else if (data == null)
                    {
                        return false;
                    }

                    nonParsedEvents++;
                    if (nonParsedEvents > 10 &&
                        (nonParsedEvents / (cruiseSequence.Count + 1)) > .5)
                    {
                        return false;
                    }
                }
                else
                {
                    if (data.Procedure == 1)
                    {
                        // A line in the same phase as previousEvent adds to the miss count before
                        // event creation; a line in a new phase ends the pass unless that phase is
                        // a cruise phase.
                        if (previousEvent.Phase.PhaseCode == phase.PhaseCode)
                        {
                            nonParsedEvents++;
                            if (nonParsedEvents > 10 &&
                                (nonParsedEvents / (cruiseSequence.Count + 1)) > .5)
                            {
                                return false;
                            }
                        }
                        else
                        {
                            if (!EFlightStage.IsCruisePhase(phase)) return true;
                        }

                        navEvent = createCruiseEvent(previousEvent, data, phase.PhaseCode);
                        if (navEvent == null)
                        {
                            nonParsedEvents++;
                            if (nonParsedEvents > 10 &&
                                (nonParsedEvents / (cruiseSequence.Count + 1)) > .5)
                            {
                                return false;
                            }
                        }
                    }
                    else
                    {
                        // Non-SID lines are left in the list for parseCruiseProcedure.
                        return true;
                    }
                }

                // The procedure-change check runs only when an event was built for this line. The
                // line is always removed, whether or not an event was created.
                if (firstEvaluation == false)
                {
                    if (navEvent != null && prevProcValue != navEvent.ProcValue)
                    {
                        cruiseSequence.Add(createProcedureChangeEvent(navEvent, prevProcValue));
                    }
                }
                else
                {
                    firstEvaluation = false;
                }

                if (navEvent != null)
                {
                    cruiseSequence.Add(navEvent);
                    // previousEvent is a ref parameter, so the caller sees the last SID event
                    // built here.
                    previousEvent = navEvent;
                    prevProcValue = navEvent.ProcValue;
                }

                flightSequenceElements.RemoveAt(0);
            }

            return true;
        }

        /// <summary>
        /// Consumes normal (Procedure 0) cruise lines. A SID or STAR line stops the pass without
        /// being consumed; the result is true for a STAR line and for a SID line when
        /// previousEvent's ProcValue as an integer is not above Normal's, and false for other SID
        /// lines and any other procedure value.
        /// </summary>
        protected virtual bool parseCruiseProcedure(ref List<string> flightSequenceElements,
                                                    ref List<EFlightEvent> cruiseSequence,
                                                    ref EFlightEvent previousEvent)
        {
            int nonParsedEvents = 0;

            EFlightPhase phase = null;

            while (flightSequenceElements.Count > 0)
            {
                string sequenceElement = flightSequenceElements.First();

                if (string.IsNullOrEmpty(sequenceElement)) return true;
                
                MFlightSequenceStringParser parser = new MFlightSequenceStringParser(sequenceElement);

                FFlightLogElementData data = null;
                EFlightNavEvent navEvent = null;

                if (!parser.ParseCruiseStageEvent(sequenceElement, out phase, out data))
                {
                    if (phase != null)
                    {
                        return !EFlightStage.IsCruisePhase(phase);
                    }
                    else if (data == null)
                    {
                        return false;
                    }

                    // Unlike the other passes, a rejected line with data but no phase is counted
                    // here without the threshold check, then removed.
                    nonParsedEvents++;
                }
                else
                {
                    if (data.Procedure == 0)
                    {
                        // A Procedure 0 line outside the cruise phases is counted as a miss but,
                        // below the threshold, still becomes an event under its own phase code.
                        if (!EFlightStage.IsCruisePhase(phase))
                        {
                            nonParsedEvents++;
                            if (nonParsedEvents > 10 &&
                                (nonParsedEvents / (cruiseSequence.Count + 1)) > .5)
                            {
                                return false;
                            }
                        }

                        navEvent = createCruiseEvent(previousEvent, data, phase.PhaseCode);
                        if (navEvent == null)
                        {
                            nonParsedEvents++;
                            if (nonParsedEvents > 10 &&
                                (nonParsedEvents / (cruiseSequence.Count + 1)) > .5)
                            {
                                return false;
                            }
                        }
                    }
                    else
                    {
                        // && binds before ||, so this reads (SID and previous procedure not above
                        // Normal) or STAR; previousEvent must be non-null when a SID line arrives
                        // here.
                        return data.Procedure == 1 &&
                             (int)previousEvent.ProcValue <= (int)FlightEventProcedure.Normal ||
                             data.Procedure == 2;
                    }
                }

                if (navEvent != null)
                {
                    cruiseSequence.Add(navEvent);
                    // The caller sees this through the ref parameter, which decides whether the
                    // STAR pass runs.
                    previousEvent = navEvent;
                }

                flightSequenceElements.RemoveAt(0);
            }

            return true;
        }

        /// <summary>
        /// Consumes STAR-flagged (Procedure 2) cruise lines; a line with any other procedure is
        /// counted as a miss and removed from the list rather than left for a later pass. A blank
        /// element or a STAR line outside the cruise phases ends the pass with true and stays in
        /// place; a rejected line ends it with true unless its phase is a cruise phase.
        /// </summary>
        protected virtual bool parseCruiseSTARProcedure(ref List<string> flightSequenceElements,
                                                        ref List<EFlightEvent> cruiseSequence,
                                                        ref EFlightEvent previousEvent)
        {
            int nonParsedEvents = 0;

            EFlightPhase phase = null;

            while (flightSequenceElements.Count > 0)
            {
                string sequenceElement = flightSequenceElements.First();

                if (string.IsNullOrEmpty(sequenceElement)) return true;
                
                MFlightSequenceStringParser parser = new MFlightSequenceStringParser(sequenceElement);

                FFlightLogElementData data = null;
                EFlightNavEvent navEvent = null;

                if (!parser.ParseCruiseStageEvent(sequenceElement, out phase, out data))
                {
                    return !EFlightStage.IsCruisePhase(phase);
                }

                if (data.Procedure == 2)
                {
                    if (!EFlightStage.IsCruisePhase(phase))
                    {
                        return true;
                    }

                    navEvent = createCruiseEvent(previousEvent, data, phase.PhaseCode);
                    if (navEvent == null)
                    {
                        nonParsedEvents++;
                        if (nonParsedEvents > 10 &&
                            (nonParsedEvents / (cruiseSequence.Count + 1)) > .5)
                        {
                            return false;
                        }
                    }
                }
                else
                {
                    nonParsedEvents++;
                    if (nonParsedEvents > 10 &&
                        (nonParsedEvents / (cruiseSequence.Count + 1)) > .5)
                    {
                        return false;
                    }
                }

                if (navEvent != null)
                {
                    cruiseSequence.Add(navEvent);
                    previousEvent = navEvent;
                }

                // Reached for both built and skipped lines, so only the early returns leave the
                // current line in the list.
                flightSequenceElements.RemoveAt(0);
            }

            return true;
        }

        /// <summary>
        /// Consumes normal (Procedure 0) landing-stage lines, sending descend, landing and on-block
        /// phases to their creators; any other phase builds no event and is counted as a miss. A
        /// SID or STAR line stops the pass unconsumed, returning true only for STAR so the STAR
        /// landing pass can follow.
        /// </summary>
        protected virtual bool parseLandingNORMALProcedure(ref List<string> flightSequenceElements,
                                                           ref List<EFlightEvent> landingEvents,
                                                           ref EFlightEvent previousEvent)
        {
            int nonParsedEvents = 0;

            EFlightPhase phase = null;

            while (flightSequenceElements.Count > 0)
            {
                string sequenceElement = flightSequenceElements.First();

                if (string.IsNullOrEmpty(sequenceElement)) return true;
                
                MFlightSequenceStringParser parser = new MFlightSequenceStringParser(sequenceElement);

                FFlightLogElementData data = null;
                EFlightNavEvent navEvent = null;

                if (!parser.ParseLandingStageEvent(sequenceElement, out phase, out data))
                {
                    // A rejected line ends the pass, successfully unless its phase is a landing
                    // phase.
                    return !EFlightStage.IsLandingPhase(phase);
                }

                if (data.Procedure == 0)
                {
                    // A non-landing phase is counted here and, if none of the three branches below
                    // matches it, counted again when navEvent stays null.
                    if (!EFlightStage.IsLandingPhase(phase))
                    {
                        nonParsedEvents++;
                        if (nonParsedEvents > 10 &&
                           (nonParsedEvents / (landingEvents.Count + 1)) > .5)
                        {
                            return false;
                        }
                    }

                    if (phase.PhaseCode == FlightPhaseCode.DescendPhase)
                    {
                        navEvent = createDescendEvent(previousEvent, data);
                    }
                    else if (phase.PhaseCode == FlightPhaseCode.LandingPhase)
                    {
                        navEvent = createLandingEvent(previousEvent, data);
                    }
                    else if (phase.PhaseCode == FlightPhaseCode.OnBlockPhase)
                    {
                        navEvent = createOnBlockEvent(previousEvent, data);
                    }

                    if (navEvent == null)
                    {
                        nonParsedEvents++;
                        if (nonParsedEvents > 10 &&
                           (nonParsedEvents / (landingEvents.Count + 1)) > .5)
                        {
                            return false;
                        }
                    }
                }
                else
                {
                    // Procedure 2 gives true, any other non-zero value false; the line stays for
                    // the next pass either way.
                    return data.Procedure == 2;
                }

                if (navEvent != null)
                {
                    landingEvents.Add(navEvent);
                    previousEvent = navEvent;
                }

                flightSequenceElements.RemoveAt(0);
            }

            return true;
        }

        /// <summary>
        /// Consumes STAR-flagged landing-stage lines, removing and counting lines with any other
        /// procedure. Unlike the normal pass, it puts an EFlightPhaseChangeEvent into landingEvents
        /// itself, ahead of the later event, whenever consecutive events differ in phase code.
        /// </summary>
        protected virtual bool parseLandingSTARProcedure(ref List<string> flightSequenceElements,
                                                         ref List<EFlightEvent> landingEvents,
                                                         ref EFlightEvent previousEvent)
        {
            int nonParsedEvents = 0;

            EFlightPhase phase = null;

            while (flightSequenceElements.Count > 0)
            {
                string sequenceElement = flightSequenceElements.First();

                if (string.IsNullOrEmpty(sequenceElement)) return true;
                
                MFlightSequenceStringParser parser = new MFlightSequenceStringParser(sequenceElement);

                FFlightLogElementData data = null;
                EFlightNavEvent navEvent = null;

                if (!parser.ParseLandingStageEvent(sequenceElement, out phase, out data))
                {
                    // A rejected line ends the pass; this result tests for a cruise phase, where
                    // the normal landing pass tests for a landing phase.
                    return !EFlightStage.IsCruisePhase(phase);
                }

                if (data.Procedure == 2)
                {
                    // A STAR line outside the landing phases ends the pass and stays in the list.
                    if (!EFlightStage.IsLandingPhase(phase))
                    {
                        return true;
                    }

                    if (phase.PhaseCode == FlightPhaseCode.DescendPhase)
                    {
                        navEvent = createDescendEvent(previousEvent, data);
                    }
                    else if (phase.PhaseCode == FlightPhaseCode.LandingPhase)
                    {
                        navEvent = createLandingEvent(previousEvent, data);
                    }
                    else if (phase.PhaseCode == FlightPhaseCode.OnBlockPhase)
                    {
                        navEvent = createOnBlockEvent(previousEvent, data);
                    }

                    if (navEvent == null)
                    {
                        nonParsedEvents++;
                        if (nonParsedEvents > 10 &&
                           (nonParsedEvents / (landingEvents.Count + 1)) > .5)
                        {
                            return false;
                        }
                    }
                }
                else
                {
                    nonParsedEvents++;
                    if (nonParsedEvents > 10 &&
                       (nonParsedEvents / (landingEvents.Count + 1)) > .5)
                    {
                        return false;
                    }
                }

                if (navEvent != null)
                {
                    // The link needs both events to be EFlightInstantEvent instances; the first
                    // event of the pass links from whatever previousEvent the caller passed in.
                    if (previousEvent != null)
                    {
                        EFlightInstantEvent tmpPrevEvent = previousEvent as EFlightInstantEvent;
                        EFlightInstantEvent tmpCurEvent = navEvent as EFlightInstantEvent;

                        if (tmpPrevEvent != null &&
                            tmpCurEvent != null &&
                            tmpPrevEvent.Phase.PhaseCode != tmpCurEvent.Phase.PhaseCode)
                        {
                            landingEvents.Add(new EFlightPhaseChangeEvent(tmpPrevEvent, tmpCurEvent));
                        }

                        previousEvent = navEvent;
                    }

                    landingEvents.Add(navEvent);
                    previousEvent = navEvent;
                }

                flightSequenceElements.RemoveAt(0);
            }

            return true;
        }

        #endregion

        #region Event creators

        /// <summary>
        /// Builds the ramp event with the full initial fuel mass and the waypoint id as its
        /// airport; entry and exit share one time, departure plus accumulated time, and ProcValue
        /// is Undefined. Unlike the other creators it does not call assignProperties, so the line's
        /// airway, weather and speed values are not copied.
        /// </summary>
        protected virtual EFlightRampEvent createRampEvent(DateTime timeOfDeparture, FFlightLogElementData data)
        {
            ERampFuelState rampState = new ERampFuelState
            {
                RampFuelMass = initialFuelMass,
                FlightTime = data.AccumulatedTime
            };

            EFlightRampEvent rampEvent = new EFlightRampEvent(timeOfDeparture + data.AccumulatedTime,
                                                              new ASSphereCoord3D<double, int>(data.WaypointLatitude,
                                                                                               data.WaypointLongitude,
                                                                                               data.FlightLevel),
                                                              rampState,
                                                              new ICAOAirport(data.WaypointId));
            // Ramp is an instant: the synthesized take-off event in parseTakeoffSequence is timed
            // 30 seconds after this shared time.
            rampEvent.ExitTime = rampEvent.EntryTime;
            rampEvent.Index = data.Index;
            rampEvent.ProcValue = FlightEventProcedure.Undefined;

            return rampEvent;
        }

        /// <summary>
        /// Fuel is the initial mass minus the line's accumulated fuel in pounds, so 20,000 lb
        /// initial and 350 accumulated give 19,650 lb. Entry time is departure time plus
        /// accumulated time, and the procedure comes from the line's Procedure field.
        /// </summary>
        protected virtual EFlightNavEvent createTakeOffEvent(FFlightLogElementData data)
        {
            ETakeoffFuelState tOState = new ETakeoffFuelState { FlightTime = data.AccumulatedTime,
                                                               TakeoffFuelMass = initialFuelMass - ASMass.Create<Pound>(data.AccumulatedFuel) };

            FlightEventProcedure flightProcDef = GetFlightEventProcedureCode(data);

            EFlightNavEvent takeOffEvent = new EFlightNavEvent(flightSpec.DepartureTime + data.AccumulatedTime,
                                                               new ASSphereCoord3D<double, int>(data.WaypointLatitude,
                                                                                          data.WaypointLongitude,
                                                                                          data.FlightLevel),
                                                               tOState,
                                                               flightProcDef,
                                                               new EFlightPhase(FlightPhaseCode.TakeOffPhase));
            return assignProperties(takeOffEvent, data);
        }

        /// <summary>
        /// Callers pass the preceding event's procedure as currProc, together with the event where
        /// the new procedure starts.
        /// </summary>
        protected virtual EFlightProcedureChangeEvent createProcedureChangeEvent(EFlightInstantEvent flightEvent,
                                                                                  FlightEventProcedure currProc)
        {
            return new EFlightProcedureChangeEvent(currProc, flightEvent);
        }

        /// <summary>
        /// Same fuel and time rules as createTakeOffEvent. The final cast gives null only if an
        /// override of assignProperties returns an event that is not an EFlightClimbEvent.
        /// </summary>
        protected virtual EFlightClimbEvent createClimbEvent(FFlightLogElementData data)
        {
            EClimbFuelState cState = new EClimbFuelState { FlightTime = data.AccumulatedTime,
                                                           ClimbFuelMass = initialFuelMass - ASMass.Create<Pound>(data.AccumulatedFuel) };
            FlightEventProcedure flightProcDef = GetFlightEventProcedureCode(data);

            EFlightClimbEvent climbEvent = new EFlightClimbEvent(flightSpec.DepartureTime + data.AccumulatedTime,
                                                                 new ASSphereCoord3D<double, int>(data.WaypointLatitude,
                                                                                                data.WaypointLongitude,
                                                                                                data.FlightLevel),
                                                                 cState,
                                                                 flightProcDef);

            return assignProperties(climbEvent, data) as EFlightClimbEvent;
        }

        /// <summary>
        /// flightLevelDirection becomes the event's phase code. When previousEvent is SID-flagged
        /// and this line is not SID, the event is an EFlightProcedureChangeEvent carrying both
        /// procedures, so the first non-SID cruise event records the departure from SID.
        /// </summary>
        protected virtual EFlightNavEvent createCruiseEvent(EFlightEvent previousEvent,
                                                            FFlightLogElementData data,
                                                            FlightPhaseCode flightLevelDirection)
        {
            ECruiseFuelState cState = new ECruiseFuelState { FlightTime = data.AccumulatedTime,
                                                         CruiseFuelMass = initialFuelMass - ASMass.Create<Pound>(data.AccumulatedFuel) };

            FlightEventProcedure flightProcDef = GetFlightEventProcedureCode(data);

            EFlightNavEvent cruiseEvent = null;
            EFlightPhase phase = new EFlightPhase(flightLevelDirection);
            if (previousEvent != null && previousEvent.IsSIDProcedure && flightProcDef != FlightEventProcedure.SID)
            {
                cruiseEvent = new EFlightProcedureChangeEvent(flightSpec.DepartureTime + data.AccumulatedTime,
                                                              new ASSphereCoord3D<double, int>(data.WaypointLatitude,
                                                                                            data.WaypointLongitude,
                                                                                            data.FlightLevel),
                                                              cState,
                                                              previousEvent.ProcValue,
                                                              flightProcDef,
                                                              phase);
            }
            else
            {
                cruiseEvent = new EFlightNavEvent(flightSpec.DepartureTime + data.AccumulatedTime,
                                                  new ASSphereCoord3D<double, int>(data.WaypointLatitude,
                                                                                  data.WaypointLongitude,
                                                                                  data.FlightLevel),
                                                  cState,
                                                  flightProcDef,
                                                  phase);
            }

            return assignProperties(cruiseEvent, data);
        }

        /// <summary>
        /// Shared builder for descend, landing and on-block phases: picks the fuel-state type from
        /// the phase code and returns null for any other phase and for SID lines. As in
        /// createCruiseEvent, the first non-SID event after a SID-flagged one becomes an
        /// EFlightProcedureChangeEvent.
        /// </summary>
        protected virtual EFlightNavEvent createLandingEvent(EFlightEvent previousEvent,
                                                             FFlightLogElementData data,
                                                             EFlightPhase phase)
        {
            EFuelState flightState = null;

            ASMass currFuelMass = ASMass.Create<Pound>(0);
            currFuelMass = initialFuelMass - ASMass.Create<Pound>(data.AccumulatedFuel);

            if (phase.PhaseCode == FlightPhaseCode.DescendPhase)
            {
                flightState = new EDescendFuelState { DescendFuelMass = currFuelMass };
            }
            else if (phase.PhaseCode == FlightPhaseCode.LandingPhase)
            {
                flightState = new ELandingFuelState { LandingFuelMass = currFuelMass };
            }
            else if (phase.PhaseCode == FlightPhaseCode.OnBlockPhase)
            {
                flightState = new EOnBlockFuelState { OnBlockFuelMass = currFuelMass };
            }
            else
            {
                return null;
            }

            flightState.FlightTime = data.AccumulatedTime;

            FlightEventProcedure flightProcDef = GetFlightEventProcedureCode(data);
            // A SID line in the landing stage gives no event; the landing passes count that null
            // as a miss.
            if (flightProcDef == FlightEventProcedure.SID) return null;

            EFlightNavEvent landingEvent = null;
            if (previousEvent != null && previousEvent.IsSIDProcedure && flightProcDef != FlightEventProcedure.SID)
            {
                landingEvent = new EFlightProcedureChangeEvent(flightSpec.DepartureTime + data.AccumulatedTime,
                                                               new ASSphereCoord3D<double, int>(data.WaypointLatitude,
                                                                                              data.WaypointLongitude,
                                                                                              data.FlightLevel),
                                                               flightState,
                                                               previousEvent.ProcValue,
                                                               flightProcDef,
                                                               phase);
            }
            else
            {
                landingEvent = new EFlightNavEvent(flightSpec.DepartureTime + data.AccumulatedTime,
                                                   new ASSphereCoord3D<double, int>(data.WaypointLatitude,
                                                                                  data.WaypointLongitude,
                                                                                  data.FlightLevel),
                                                  flightState,
                                                  flightProcDef,
                                                  phase);
            }

            return assignProperties(landingEvent, data);
        }

        /// <summary>
        /// Used by both landing passes for descend-phase lines.
        /// </summary>
        protected virtual EFlightNavEvent createDescendEvent(EFlightEvent previousEvent,
                                                             FFlightLogElementData data)
        {
            return createLandingEvent(previousEvent,
                                      data,
                                      new EFlightPhase(FlightPhaseCode.DescendPhase));
        }

        /// <summary>
        /// Used by both landing passes for landing-phase lines; on-block lines go to
        /// createOnBlockEvent instead.
        /// </summary>
        protected virtual EFlightNavEvent createLandingEvent(EFlightEvent previousEvent,
                                                             FFlightLogElementData data)
        {
            return createLandingEvent(previousEvent,
                                      data,
                                      new EFlightPhase(FlightPhaseCode.LandingPhase));
        }

        /// <summary>
        /// Builds an EFlightOnBlockEvent with the waypoint id as arrival airport; SID lines give
        /// null, which the landing passes count as a miss. Unlike createLandingEvent it never
        /// yields a procedure-change event, and the procedure comes only from the assignProperties
        /// flags.
        /// </summary>
        protected virtual EFlightOnBlockEvent createOnBlockEvent(EFlightEvent previousEvent,
                                                             FFlightLogElementData data)
        {
            EOnBlockFuelState flightState = new EOnBlockFuelState();

            flightState.OnBlockFuelMass = initialFuelMass - ASMass.Create<Pound>(data.AccumulatedFuel);
            flightState.FlightTime = data.AccumulatedTime;

            if (data.Procedure == 1) return null;

            ICAOAirport waypointId = new ICAOAirport(data.WaypointId);

            EFlightOnBlockEvent onBlockEvent = null;

            onBlockEvent = new EFlightOnBlockEvent(flightSpec.DepartureTime + data.AccumulatedTime,
                                                   new ASSphereCoord3D<double, int>(data.WaypointLatitude,
                                                                              data.WaypointLongitude,
                                                                              data.FlightLevel),
                                                  flightState,
                                                  waypointId);

            return assignProperties(onBlockEvent, data) as EFlightOnBlockEvent;
        }

        /// <summary>
        /// Appends a (previous phase, phase-change event) pair straight to sequence.Sequence when
        /// the two phase codes differ. Returns true on any phase-code change, even when nothing was
        /// appended because an event is not an EFlightInstantEvent, and false for null arguments or
        /// equal codes; callers here ignore the result.
        /// </summary>
        protected virtual bool addPhaseChange(EFlightEventSequenceBase sequence,
                                              EFlightEvent prevEvent, EFlightEvent nextEvent)
        {
            if (sequence == null || prevEvent == null || nextEvent == null) return false;

            // Only phase codes are compared, so a procedure change within one phase adds nothing
            // here.
            if (prevEvent.Phase.PhaseCode != nextEvent.Phase.PhaseCode)
            {
                EFlightInstantEvent from = prevEvent as EFlightInstantEvent;
                EFlightInstantEvent to = nextEvent as EFlightInstantEvent;

                if (from != null && to != null)
                {
                    // Filed under prevEvent's phase, the phase being left.
                    sequence.Sequence.Add(Tuple.Create<IEFlightPhase, IEFlightEvent>(prevEvent.Phase,
                                                                                     new EFlightPhaseChangeEvent(from, to)));
                }

                return true;
            }

            return false;
        }

        #endregion
 
        /// <summary>
        /// Re-evaluated on every access: an EFlightLog supplies its trip fuel package total, any
        /// other log the total weight of its ramp state's fuel tanks. When neither is available the
        /// result is 0 lb, and each computed fuel mass then comes out as minus the line's
        /// accumulated fuel.
        /// </summary>
        protected ASMass initialFuelMass
        {
            get
            {
                if (flightLog != null)
                {
                    EFlightLog eFlightLog = flightLog as EFlightLog;
                    if (eFlightLog != null)
                    {
                        return eFlightLog.TripPackage.FuelPackage.TotalFuel;
                    }
                    else if ((flightLog.AircraftRampState != null) &&
                            (flightLog.AircraftRampState.Structure != null) &&
                            (flightLog.AircraftRampState.Structure.FuelTankList != null))
                    {
                        return flightLog.AircraftRampState.Structure.FuelTankList.TotalFuelWeight();
                    }
                }
                return ASMass.Create<Pound>(0);
            }
        }

        /// <summary>
        /// Maps Procedure 1 to SID, 2 to STAR, and everything else, including null data, to Normal.
        /// </summary>
        private FlightEventProcedure GetFlightEventProcedureCode(FFlightLogElementData data)
        {
            FlightEventProcedure result = FlightEventProcedure.Normal;

            if (data == null) return result;
            if (data.Procedure == 1)
            {
                result = FlightEventProcedure.SID;
            }
            else if (data.Procedure == 2)
            {
                result = FlightEventProcedure.STAR;
            }

            return result;
        }
    }
}
