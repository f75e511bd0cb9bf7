/*
 * Contract for single-engine operations data: read-only airport and sequence lists plus flight
 * specification data, a method that renders report text, and a setter that takes an
 * IEFlightSpecification.
 */
using System.Collections.Generic;
using SelnoTix.Domain.ASFlight.Entity.SingleEngineOps;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.ASFlight.Entity.FlightSpecification
{
    public interface ISingleEngineOpsData
    {
        IEnumerable<ISingleEngineOpsAirport> SingleEngineOpsAirportList { get; }
        IEnumerable<ISingleEngineOpsSequence> SingleEngineOpsSequenceList { get; }
        ISingleEngineOpsFlightSpecData SingleEngineOpsFlightSpecData { get; }
        string GenerateReportText();
        void SetFlightSpecData(IEFlightSpecification flightSpec);
    }
}
