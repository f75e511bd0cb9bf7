using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.Utility.ASUnits.Time;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    /// <summary>
    /// Interface defining the certification necessary for an aircraft
    /// </summary>
    public interface IEAircraftCertification
    {
        /// <summary>
        /// The name of the certification that qualified the aircraft
        /// </summary>
        string CertificationName { get; }

        /// <summary>
        /// The distance an aircraft can fly on one engine
        /// </summary>
        ASLength EmergencyFlightDistance { get; set; }

        /// <summary>
        /// The time an aircraft can fly on one engine
        /// </summary>
        ASTime EmergencyFlightTime { get; set; }
    }
}
