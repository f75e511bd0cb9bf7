/*
 * Declares an ordered list of phase and event pairs. ContainsKey and GetValue look entries up by
 * FlightPhaseCode, and read-only views expose phase-change events, navigation events and a
 * validity flag.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IEFlightEventSequenceBase
    {
        List<Tuple<IEFlightPhase, IEFlightEvent>> Sequence { get; set; }
        IEnumerable<IEFlightPhaseChangeEvent> PhaseEvents { get; }
        IEnumerable<IEFlightNavEvent> NavEvents { get; }
        bool ContainsKey(FlightPhaseCode phase);
        Tuple<IEFlightPhase, IEFlightEvent> GetValue(FlightPhaseCode phase);
        bool IsValid { get; }
    }
}
