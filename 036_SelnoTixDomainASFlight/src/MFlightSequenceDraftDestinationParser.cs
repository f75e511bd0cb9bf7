/*
 * Turns a multi-line draft flight-log text into a flight sequence made of takeoff, cruise and
 * landing stages, and builds the single flight events for those stages from per-row log data.
 * doParse discards the first line and then runs the base class's takeoff, cruise and landing
 * parsers in that order. It hands the last event of each finished stage to the next one so that a
 * change of procedure can be detected. Warning-level parser exceptions are counted and parsing
 * goes on, while any other severity is rethrown. The event factory overrides set each fuel mass as
 * initial fuel minus the accumulated burn in pounds and each time as departure time plus
 * accumulated time, and most of them finish in assignProperties.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using SelnoTix.Domain.ASFlight.FlightCalculation;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.FlightEvent;

using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.Utility.ASAviationCodes.ICAO;
using SelnoTix.Domain.ASFlight.Entity.FlightEvent;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASFlight.Entity.FlightSequence.FlightPhase;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASGeometry.Coordinates;

namespace SelnoTix.Domain.ASFlight
{
    public class MFlightSequenceDraftDestinationParser : MFlightSequenceDestinationParser
    {
        private static object s_AccessControl = new object();

        public MFlightSequenceDraftDestinationParser(EFlightSpecification flightSpec, IFlightLog flightLog) : base(flightSpec, flightLog)
        {
        }

        /// <summary>
        /// Returns null when the text has fewer than two lines, when the landing parser returns
        /// false, or when there were errors and the takeoff or landing stage has no events;
        /// otherwise it returns a new EBasicFlightSequence.
        /// </summary>
        protected override EFlightSequence doParse(string flightSequenceString, PPSCalcFlightLogType type)
        {
            ETakeoffEventSequence takeOffSequence = null;
            ECruiseStageEventSequence cruiseStageSequence = null;
            ELandingStageEventSequence landingStageSequence = null;

            List<string> lines = flightSequenceString.Split('\n').ToList();

            // Splitting an empty string or a single line without '\n' gives one element, so such
            // input ends here with null.
            if (lines.Count() <= 1)
                return null;

            // Only the lines after the first one reach the stage parsers.
            lines.RemoveAt(0);

            try
            {
                bool mayProceed = true;
                // Counts the stages that returned false or threw a Warning-level exception; its
                // value decides whether landing is tried and how the result is built.
                int errorFlag = 0;

                try
                {
                    // The list is passed by ref, so the parser may replace the list that the
                    // cruise and landing stages read next.
                    if (!this.parseTakeoffSequence(ref lines, ref takeOffSequence))
                        errorFlag++;
                }
                catch (ASFlightParserException sle)
                {
                    errorFlag++;
                    // Only Warning severity lets parsing continue; any other level turns
                    // mayProceed false and the exception leaves the method.
                    mayProceed = sle.SeverityLevel == SeverityLevel.Warning;
                    if (mayProceed == false)
                        throw sle;
                }

                IEFlightEvent previous = null;

                if (mayProceed == true)
                {
                    try
                    {
                        // Item2 of the last tuple is the last takeoff event; if takeoff produced
                        // no sequence, previous stays null and is passed to the cruise parser as
                        // null.
                        if (takeOffSequence != null)
                            previous = takeOffSequence.Sequence.Last().Item2;

                        if (this.parseCruiseSequence((EFlightEvent)previous, ref lines, ref cruiseStageSequence))
                        {
                            // previous only moves forward when cruise actually produced events, so
                            // an empty cruise stage leaves landing chained to the last takeoff
                            // event.
                            if (cruiseStageSequence.Sequence.Count > 0)
                                previous = cruiseStageSequence.Sequence.Last().Item2;
                        }
                        else errorFlag++;
                    }
                    catch (ASFlightParserException sle)
                    {
                        errorFlag++;
                        mayProceed = sle.SeverityLevel == SeverityLevel.Warning;
                        if (mayProceed == false)
                            throw sle;
                    }
                }

                // Landing is skipped once two stages have failed; for example, a failed takeoff
                // and a failed cruise give errorFlag 2, landing stays null, becomes empty below,
                // and the method returns null.
                if (mayProceed == true && errorFlag < 2)
                {
                    try
                    {
                        // A false result from the landing parser returns null at once, even when
                        // takeoff and cruise both succeeded.
                        if (!this.parseLandingSequence((EFlightEvent)previous, ref lines, ref landingStageSequence))
                            return null;
                    }
                    catch (ASFlightParserException sle)
                    {
                        errorFlag++;
                        mayProceed = sle.SeverityLevel == SeverityLevel.Warning;
                        if (mayProceed == false)
                            throw sle;
                    }
                }

                EBasicFlightSequence flightSequence = null;

                // With no counted errors, the three stage results go into the sequence as the
                // parsers left them.
                if (errorFlag == 0)
                    flightSequence = new EBasicFlightSequence(takeOffSequence, cruiseStageSequence, landingStageSequence);

                else
                {
                    // After an error, any missing stage is replaced by an empty sequence, and a
                    // result is built only when takeoff and landing each have at least one event;
                    // the cruise stage may stay empty.
                    if (takeOffSequence == null)
                        takeOffSequence = new ETakeoffEventSequence();
                    if (cruiseStageSequence == null)
                        cruiseStageSequence = new ECruiseStageEventSequence();
                    if (landingStageSequence == null)
                        landingStageSequence = new ELandingStageEventSequence();

                    if (takeOffSequence.Sequence.Count >= 1 && landingStageSequence.Sequence.Count >= 1)
                        flightSequence = new EBasicFlightSequence(takeOffSequence, cruiseStageSequence, landingStageSequence);
                    else
                        return null;
                }

                return flightSequence;
            }
            catch (Exception ex)
            {
                // Every exception, including the ones rethrown above, goes back to the caller.
                throw ex;
            }
        }

        /// <summary>
        /// Builds the ramp event: fuel mass comes from the flight specification's actual fuel, time
        /// is the given departure time plus accumulated time, and the waypoint id is used as the
        /// ICAO airport code.
        /// </summary>
        protected override EFlightRampEvent createRampEvent(DateTime timeOfDeparture, FFlightLogElementData data)
        {
            ERampFuelState fuelState = new ERampFuelState();
            fuelState.RampFuelMass = this.flightSpec.ActualFuel;
            fuelState.FlightTime = data.AccumulatedTime;

            EFlightRampEvent flightEvent = new EFlightRampEvent(timeOfDeparture + data.AccumulatedTime, new ASSphereCoord3D<double, int>(data.WaypointLatitude, data.WaypointLongitude, data.FlightLevel),
                                                     fuelState,
                                                     new ICAOAirport(data.WaypointId));
            flightEvent.Index = data.Index;

            // Procedure code 1 sets the SID flag, 2 sets the STAR flag, and any other code sets
            // the procedure to Undefined.
            if (data.Procedure == 1)
            {
                flightEvent.IsSIDProcedure = true;
            }
            else if (data.Procedure == 2)
            {
                flightEvent.IsSTARProcedure = true;
            }
            else flightEvent.ProcValue = FlightEventProcedure.Undefined;

            return flightEvent;
        }

        /// <summary>
        /// Fills in index, entry fuel time, position, waypoint, airway, FIR, accumulated distance
        /// and the procedure flags on the given event, and returns that same instance, so callers
        /// can cast the result back to the subtype they created.
        /// </summary>
        protected virtual EFlightNavEvent assignProperties(EFlightNavEvent flightEvent, FFlightLogElementData data)
        {
            flightEvent.Index = data.Index;

            flightEvent.EntryFuelState.FlightTime = data.AccumulatedTime;

            ASSphereCoord3D<double, int> position = new ASSphereCoord3D<double, int>(data.WaypointLatitude, data.WaypointLongitude, data.FlightLevel);

            EFlightWayPointData waypoint = new EFlightWayPointData(data.WaypointId, data.WaypointName, data.WaypointType, data.WaypointVariation, data.WaypointFrequency, data.MSA);

            EFlightAirwayData airway = new EFlightAirwayData(data.AirwayId, data.AirwayCourse, data.AirwayMinFL, data.AirwayMaxFL, data.AirwayCruiseTable, data.AirwayCompulsaryPoint);

            EFlightPosition flightPos = null;

            // When the computed from-FIR and to-FIR differ, the row lies on a boundary, and a
            // crossing position keeps the reported FIR together with both computed FIRs.
            if (data.CalculatedFromFIR != data.CalculatedToFIR)
            {
                flightPos = new EFlightFIRCrossingPosition(new ICAOFir(data.FIR), new ICAOFir(data.CalculatedFromFIR), new ICAOFir(data.CalculatedToFIR), waypoint, airway, data.CalculatedCourse, position);
            }
            else
                flightPos = new EFlightPosition(new ICAOFir(data.FIR), waypoint, airway, data.CalculatedCourse, position);

            flightEvent.NAVPosition = flightPos;
            // The accumulated distance value is taken as nautical miles.
            flightEvent.AccumulatedDistance = ASLength.Create<NauticalMile>(data.AccumulatedDistance);

            if (data.Procedure == 1)
            {
                flightEvent.IsSIDProcedure = true;
            }
            else if (data.Procedure == 2)
            {
                flightEvent.IsSTARProcedure = true;
            }
            else flightEvent.ProcValue = FlightEventProcedure.Undefined;

            return flightEvent;
        }

        protected override EFlightNavEvent createTakeOffEvent(FFlightLogElementData data)
        {
            ETakeoffFuelState fuelState = new ETakeoffFuelState();

            fuelState.FlightTime = data.AccumulatedTime;
            // Remaining fuel is initial fuel minus the accumulated burn read as pounds; for
            // example, an initial 20000 lb with 1500 accumulated gives 18500 lb.
            fuelState.TakeoffFuelMass = this.initialFuelMass - ASMass.Create<Pound>(data.AccumulatedFuel);

            FlightEventProcedure procValue = FlightEventProcedure.Undefined;

            if (data.Procedure == 1)
            {
                procValue = FlightEventProcedure.SID;
            }
            else if (data.Procedure == 2)
            {
                procValue = FlightEventProcedure.STAR;
            }

            // Unlike the ramp event, the time here is based on the flight specification's
            // departure time and not on an argument.
            EFlightNavEvent flightEvent = new EFlightNavEvent(this.flightSpec.DepartureTime + data.AccumulatedTime, new ASSphereCoord3D<double, int>(data.WaypointLatitude, data.WaypointLongitude, data.FlightLevel),
                                                            fuelState,
                                                            procValue,
                                                            new EFlightPhase(FlightPhaseCode.TakeOffPhase));

            return assignProperties(flightEvent, data);
        }

        protected override EFlightProcedureChangeEvent createProcedureChangeEvent(EFlightInstantEvent flightEvent, FlightEventProcedure currProc)
        {
            // Wraps the given event in a procedure-change event that carries the current
            // procedure.
            return new EFlightProcedureChangeEvent(currProc, flightEvent);
        }

        protected override EFlightClimbEvent createClimbEvent(FFlightLogElementData data)
        {
            EClimbFuelState fuelState = new EClimbFuelState();

            fuelState.FlightTime = data.AccumulatedTime;
            fuelState.ClimbFuelMass = this.initialFuelMass - ASMass.Create<Pound>(data.AccumulatedFuel);

            FlightEventProcedure procValue = FlightEventProcedure.Undefined;

            if (data.Procedure == 1)
            {
                procValue = FlightEventProcedure.SID;
            }
            else if (data.Procedure == 2)
            {
                procValue = FlightEventProcedure.STAR;
            }

            EFlightClimbEvent flightEvent = new EFlightClimbEvent(this.flightSpec.DepartureTime + data.AccumulatedTime, new ASSphereCoord3D<double, int>(data.WaypointLatitude, data.WaypointLongitude, data.FlightLevel),
                                                                fuelState,
                                                                procValue);



            // The cast succeeds because assignProperties returns the same EFlightClimbEvent object
            // it was given.
            return this.assignProperties(flightEvent, data) as EFlightClimbEvent;
        }

        protected override EFlightNavEvent createCruiseEvent(EFlightEvent previousEvent, FFlightLogElementData data, FlightPhaseCode flightLevelDirection)
        {
            ECruiseFuelState fuelState = new ECruiseFuelState();

            fuelState.FlightTime = data.AccumulatedTime;
            fuelState.CruiseFuelMass = this.initialFuelMass - ASMass.Create<Pound>(data.AccumulatedFuel);

            FlightEventProcedure procValue = FlightEventProcedure.Undefined;

            if (data.Procedure == 1)
            {
                procValue = FlightEventProcedure.SID;
            }
            else if (data.Procedure == 2)
            {
                procValue = FlightEventProcedure.STAR;
            }

            EFlightNavEvent flightEvent = null;


            EFlightPhase flightPhase = new EFlightPhase(flightLevelDirection);

            // Leaving a SID creates a procedure-change event; for example, a SID previous event
            // and a row with procedure 0 give a change from the previous procedure to Undefined.
            if (previousEvent.IsSIDProcedure == true && !(procValue == FlightEventProcedure.SID))
            {
                flightEvent = new EFlightProcedureChangeEvent(this.flightSpec.DepartureTime + data.AccumulatedTime, new ASSphereCoord3D<double, int>(data.WaypointLatitude, data.WaypointLongitude, data.FlightLevel),
                                                                     (EFuelState)fuelState,
                                                                     previousEvent.ProcValue,
                                                                     procValue,
                                                                     flightPhase);
            }
            else
            {
                flightEvent = new EFlightNavEvent(this.flightSpec.DepartureTime + data.AccumulatedTime, new ASSphereCoord3D<double, int>(data.WaypointLatitude, data.WaypointLongitude, data.FlightLevel),
                                                                     fuelState,
                                                                     procValue,
                                                                     flightPhase);
            }

            return assignProperties(flightEvent, data);
        }

        /// <summary>
        /// The phase chooses the fuel state type (descend, landing or on-block); any other phase
        /// returns null before the row is used.
        /// </summary>
        protected virtual EFlightNavEvent createLandingEvent(EFlightEvent previousEvent, FFlightLogElementData data, EFlightPhase phase)
        {
            EFuelState fuelState = null;

            if (phase.PhaseCode == FlightPhaseCode.DescendPhase)
            {
                fuelState = new EDescendFuelState();
                ((EDescendFuelState)fuelState).DescendFuelMass = this.initialFuelMass - ASMass.Create<Pound>(data.AccumulatedFuel);
            }
            else if (phase.PhaseCode == FlightPhaseCode.LandingPhase)
            {
                fuelState = new ELandingFuelState();
                ((ELandingFuelState)fuelState).LandingFuelMass = this.initialFuelMass - ASMass.Create<Pound>(data.AccumulatedFuel);
            }
            else if (phase.PhaseCode == FlightPhaseCode.OnBlockPhase)
            {
                fuelState = new EOnBlockFuelState();
                ((EOnBlockFuelState)fuelState).OnBlockFuelMass = this.initialFuelMass - ASMass.Create<Pound>(data.AccumulatedFuel);
            }
            else return null;

            fuelState.FlightTime = data.AccumulatedTime;

            FlightEventProcedure procValue = FlightEventProcedure.Undefined;

            // A row marked as SID yields no event in these phases, so the caller receives null.
            if (data.Procedure == 1)
            {
                return null;
            }
            else if (data.Procedure == 2)
            {
                procValue = FlightEventProcedure.STAR;
            }

            EFlightNavEvent flightEvent = null;

            // procValue can only be Undefined or STAR here, so this branch is taken whenever the
            // previous event was a SID.
            if (previousEvent.IsSIDProcedure == true && !(procValue == FlightEventProcedure.SID))
            {
                flightEvent = new EFlightProcedureChangeEvent(this.flightSpec.DepartureTime + data.AccumulatedTime, new ASSphereCoord3D<double, int>(data.WaypointLatitude, data.WaypointLongitude, data.FlightLevel),
                                                                     fuelState,
                                                                     previousEvent.ProcValue,
                                                                     procValue,
                                                                     phase);
            }
            else
            {
                flightEvent = new EFlightNavEvent(this.flightSpec.DepartureTime + data.AccumulatedTime, new ASSphereCoord3D<double, int>(data.WaypointLatitude, data.WaypointLongitude, data.FlightLevel),
                                                                     fuelState,
                                                                     procValue,
                                                                     phase);
            }

            return assignProperties(flightEvent, data);
        }

        /// <summary>
        /// Descend events use the shared landing-stage builder with the descend phase.
        /// </summary>
        protected override EFlightNavEvent createDescendEvent(EFlightEvent previousEvent, FFlightLogElementData data)
        {
            return createLandingEvent(previousEvent, data, new EFlightPhase(FlightPhaseCode.DescendPhase));
        }

        /// <summary>
        /// Landing events use the shared builder with the landing phase; this overload and the
        /// three-argument one differ only in their parameters.
        /// </summary>
        protected override EFlightNavEvent createLandingEvent(EFlightEvent previousEvent, FFlightLogElementData data)
        {
            return createLandingEvent(previousEvent, data, new EFlightPhase(FlightPhaseCode.LandingPhase));
        }

        protected override EFlightOnBlockEvent createOnBlockEvent(EFlightEvent previousEvent, FFlightLogElementData data)
        {
            // On-block events come from the base class implementation and not from the phase-based
            // builder above.
            return base.createOnBlockEvent(previousEvent, data);
        }
    }
}
