/*
 * Declares a computed flight sequence. It exposes phase-change and navigation events, and single
 * ramp, takeoff, landing and on-block events. Takeoff and landing are typed as IEFlightNavEvent.
 * FIR queries return the first and last point in a FIR, the distance and time travelled there, the
 * entry time, and every FIR passed.
 */
using SelnoTix.Utility.ASAviationCodes.ICAO;
using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.Utility.ASUnits.Time;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IEFlightSequence
    {
        IEnumerable<IEFlightPhaseChangeEvent> PhaseEvents { get; }
        IEnumerable<IEFlightNavEvent> NavEvents { get; }
        IEFlightRampEvent RampEvent { get; }
        IEFlightNavEvent TakeoffEvent { get; }
        IEFlightNavEvent LandingEvent { get; }
        IEFlightOnBlockEvent OnBlockEvent { get; }
        int Count { get; }
        
        IEFlightNavEvent GetFirstPointInFir(ICAOFir fir);
        IEFlightNavEvent GetLastPointInFir(ICAOFir fir);
        ASLength GetDistanceTraveledInFIR(ICAOFir fir);
        ASTime GetTimeTraveledInFIR(ICAOFir fir);
        ASTime EntryTimeInFIR(ICAOFir fir);
        IEnumerable<ICAOFir> GetAllFIRPassedThrough();
        /// <summary>
        /// PPSVersion is the only member here that has a setter; all others are getters or methods.
        /// </summary>
        string PPSVersion { get; set; }
    }
}
