/*
 * Declares a wrapper around a FlightPhaseCode with equality, hashing, Next for the following phase
 * and IsBefore for ordering two phases.
 */
using System.Runtime.Serialization;
using System.Xml.Serialization;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IEFlightPhase
    {
        [DataMember] FlightPhaseCode PhaseCode { get; set; }
        bool Equals(IEFlightPhase other);
        new bool Equals(object obj);
        new int GetHashCode();
        IEFlightPhase Next();
        bool IsBefore(IEFlightPhase flightPhase);
    }
}
