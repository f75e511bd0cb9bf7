/*
 * Wraps a FlightStage value and declares Equals and GetHashCode for comparing stages.
 */
using System.Xml.Serialization;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IEFlightStage
    {
        FlightStage Stage { get; set; }

        bool Equals(IEFlightStage other);
        new bool Equals(object obj);
        new int GetHashCode();
    }
}
