/*
 * Models two kinds of aircraft certification as subclasses of an abstract base, and each subclass
 * reports its CertificationName from one of the base's two static strings. The ETOPS kind carries
 * emergency flight distance and time, approach fuel and a chart flag, while the adequate kind
 * carries only distance and time.
 */
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.Utility.ASUnits.Time;

namespace SelnoTix.Domain.Aircraft.Entity
{
    public abstract class EAircraftCertification
    {
        /// <summary>
        /// These are public static fields, not constants, so assigning either one changes the name
        /// that every instance of the matching subclass reports.
        /// </summary>
        public static string ETOPS = "ETOPS Certification";
        public static string ADEQUATE = "Adequate Certification";

        protected EAircraftCertification()
        {

        }
        public abstract string CertificationName { get; }
    }

    public class EAircraftETOPSCertification : EAircraftCertification, SelnoTix.Domain.ASInterfaces.EntityInterfaces.IEAircraftCertification
    {
        public override string CertificationName
        {
            get
            {
                return ETOPS;
            }
        }

        public ASLength EmergencyFlightDistance { get; set; }

        public ASTime EmergencyFlightTime { get; set; }

        public ASMass ETOPSApproachFuel { get; set; }

        public bool DrawCircleOnCB { get; set; }
    }

    public class EAircraftAdequateCertification : EAircraftCertification, SelnoTix.Domain.ASInterfaces.EntityInterfaces.IEAircraftCertification
    {
        public override string CertificationName
        {
            get
            {
                return ADEQUATE;
            }
        }

        public ASLength EmergencyFlightDistance { get; set; }

        public ASTime EmergencyFlightTime { get; set; }
    }
}
