/*
 * Maps each flight stage to its event sequence and answers queries across all stages. PhaseEvents
 * and NavEvents rebuild a fresh list from every stage on each read and sort it by phase code. The
 * FIR queries reorder NavEvents by accumulated distance and take the first and last points whose
 * position lies in the given FIR, and the distance and time spent there are derived from those two
 * points. The ramp, takeoff, landing and on-block properties look up one phase in a fixed stage
 * and return null when the stage, the phase or the expected event type is missing.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Utility.ASAviationCodes.ICAO;
using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.Utility.ASUnits.Time;

using SelnoTix.Domain.ASFlight.FlightPhase;
using SelnoTix.Domain.ASFlight.FlightEvent;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.ASFlight
{
    public class EFlightSequence :
        Dictionary<EFlightStage, EFlightEventSequenceBase>,
        IEFlightSequence
    {
        public String PPSVersion { get; set; }

        /// <summary>
        /// Concatenates the stages in dictionary enumeration order; OrderBy is a stable sort, so
        /// events that share a phase code keep that order.
        /// </summary>
        public IEnumerable<IEFlightPhaseChangeEvent> PhaseEvents
        {
            get
            {
                List<IEFlightPhaseChangeEvent> eventsList = new List<IEFlightPhaseChangeEvent>();

                foreach (var stage in this)
                {
                    eventsList.AddRange(stage.Value.PhaseEvents);
                }

                return
                    eventsList.AsEnumerable()
                    .OrderBy(p => p.Phase.PhaseCode);
            }
        }

        /// <summary>
        /// Built the same way as PhaseEvents and recomputed on every access, so each method below
        /// that reads it more than once rebuilds and re-sorts the list each time.
        /// </summary>
        public IEnumerable<IEFlightNavEvent> NavEvents
        {
            get
            {
                List<IEFlightNavEvent> eventsList = new List<IEFlightNavEvent>();

                foreach (var stage in this)
                {
                    eventsList.AddRange(stage.Value.NavEvents);
                }

                return
                    eventsList.AsEnumerable()
                    .OrderBy(p => p.Phase.PhaseCode);
            }
        }

        public IEFlightNavEvent GetFirstPointInFir(ICAOFir fir)
        {
            //Order the navEvents by AccumulatedDistance, then finds out the first nav Point in a FIR
            return NavEvents.OrderBy(n => n.AccumulatedDistance).Where(
                n => n.NAVPosition != null && n.NAVPosition.FirICAOCode != null && n.NAVPosition.FirICAOCode.Equals(fir)
                ).FirstOrDefault();
        }

        /// <summary>
        /// Reverse after OrderBy puts the greatest accumulated distance first, so FirstOrDefault
        /// picks the farthest point in the FIR; among equal distances it picks the one that came
        /// later in NavEvents.
        /// </summary>
        public IEFlightNavEvent GetLastPointInFir(ICAOFir fir)
        {
            return NavEvents.OrderBy(n => n.AccumulatedDistance).Reverse().Where(
                n => n.NAVPosition != null && n.NAVPosition.FirICAOCode != null && n.NAVPosition.FirICAOCode.Equals(fir)
                ).FirstOrDefault();
        }

        /// <summary>
        /// Example: a first point at 120 and a last point at 450 in accumulated distance give 330;
        /// a FIR touched at a single point gives zero, and a FIR never reached gives ASLength.Zero.
        /// </summary>
        public ASLength GetDistanceTraveledInFIR(ICAOFir fir)
        {
            var lastNav = GetLastPointInFir(fir);
            var firstNav = GetFirstPointInFir(fir);

            if (lastNav != null && firstNav != null)
            {
                return lastNav.AccumulatedDistance - firstNav.AccumulatedDistance;
            }

            return ASLength.Zero;
        }

        /// <summary>
        /// The GetTimeTraveledInFIR function return the flight TIME of the flight in the FIR.
        /// </summary>
        /// <param name="fir"> the FIR whose flight time should be returned</param>
        /// <returns>the flight TIME of the flight in the FIR.</returns>
        public ASTime GetTimeTraveledInFIR(ICAOFir fir)
        {
            var lastNav = GetLastPointInFir(fir);
            var firstNav = GetFirstPointInFir(fir);

            if (lastNav != null && firstNav != null)
            {
                // The difference of the two EntryTime values has TotalMinutes wrapped as an ASTime
                // in minutes; for example, entries at 10:05 and 10:47 give 42 minutes.
                return ASTime.Create<Minute>((lastNav.EntryTime - firstNav.EntryTime).TotalMinutes);
            }

            return ASTime.Zero;
        }

        /// <summary>
        /// The EntryTimeInFIR function return the flight TIME of the flight at the FIR.
        /// </summary>
        /// <param name="fir"> the FIR whose flight TIME should be returned</param>
        /// <returns>the flight TIME of the flight at the fir.</returns>
        public ASTime EntryTimeInFIR(ICAOFir fir)
        {
            var firstNav = GetFirstPointInFir(fir);

            if (firstNav != null)
            {
                // Measured from the first element of NavEvents, which is ordered by phase code,
                // not by distance; First would throw on an empty sequence, but a non-null firstNav
                // means NavEvents has at least one event.
                return ASTime.Create<Minute>((firstNav.EntryTime - NavEvents.First().EntryTime).TotalMinutes);
            }

            return ASTime.Zero;
        }

        public IEFlightRampEvent RampEvent
        {
            get
            {
                // The FlightStage value is cast to the EFlightStage key type, so the lookup
                // depends on how EFlightStage defines equality.
                if (this.ContainsKey((EFlightStage)FlightStage.TakeoffStage))
                {
                    if (this[(EFlightStage)FlightStage.TakeoffStage].ContainsKey(FlightPhaseCode.RampPhase))
                    {
                        var tuple = this[(EFlightStage)FlightStage.TakeoffStage].GetValue(FlightPhaseCode.RampPhase);
                        if (tuple != null)
                        {
                            // The as cast yields null when the stored event is not an
                            // EFlightRampEvent.
                            return tuple.Item2 as EFlightRampEvent;
                        }
                    }
                }

                return null;
            }
            // The setter discards its value; the getter always recomputes the result from the
            // dictionary.
            private set { }
        }

        public IEFlightNavEvent TakeoffEvent
        {
            get
            {
                if (this.ContainsKey((EFlightStage)FlightStage.TakeoffStage))
                {
                    if (this[(EFlightStage)FlightStage.TakeoffStage].ContainsKey(FlightPhaseCode.TakeOffPhase))
                    {
                        var tuple = this[(EFlightStage)FlightStage.TakeoffStage].GetValue(FlightPhaseCode.TakeOffPhase);
                        if (tuple != null)
                        {
                            return tuple.Item2 as EFlightNavEvent;
                        }
                    }
                }

                return null;
                
            }
            private set { }
        }

        public IEFlightNavEvent LandingEvent
        {
            get
            {
                if (this.ContainsKey((EFlightStage)FlightStage.LandingStage))
                {
                    if (this[(EFlightStage)FlightStage.LandingStage].ContainsKey(FlightPhaseCode.LandingPhase))
                    {
                        var tuple = this[(EFlightStage)FlightStage.LandingStage].GetValue(FlightPhaseCode.LandingPhase);
                        if (tuple != null)
                        {
                            return tuple.Item2 as EFlightNavEvent;
                        }
                    }
                }

                return null;
            }
            private set { }
        }

        public IEFlightOnBlockEvent OnBlockEvent
        {
            get
            {
                if (this.ContainsKey((EFlightStage)FlightStage.LandingStage))
                {
                    if (this[(EFlightStage)FlightStage.LandingStage].ContainsKey(FlightPhaseCode.OnBlockPhase))
                    {
                        var tuple = this[(EFlightStage)FlightStage.LandingStage].GetValue(FlightPhaseCode.OnBlockPhase);
                        if (tuple != null)
                        {
                            return tuple.Item2 as EFlightOnBlockEvent;
                        }
                    }
                }

                return null;
            }
            private set { }
        }

        /// <summary>
        /// Events without a position or without a FIR code are skipped, and Distinct collapses
        /// repeats using ICAOFir equality.
        /// </summary>
        public IEnumerable<ICAOFir> GetAllFIRPassedThrough()
        {
            return NavEvents
                .Where(n => n != null && n.NAVPosition != null && n.NAVPosition.FirICAOCode != null)
                .Select(n => n.NAVPosition.FirICAOCode).Distinct();
        }
    }
}
