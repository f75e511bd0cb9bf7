using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.Utility.ASUnits.Time;

namespace SelnoTix.Domain.Aircraft
{
    /// <summary>
    /// Implements the interface <see cref="IEAircaftClimbPerformance"/>.
    /// This class is a component of <see cref="EAircraft"/> and holds information about
    /// an instances climb performance.
    /// </summary>
    public class EAircaftClimbPerformance : IEAircaftClimbPerformance
    {
        /// <summary>
        /// Implements the <see cref="IEAircaftClimbPerformance.ClimbFuel"/> member
        /// </summary>
        public ASMass ClimbFuel
        {
            // All three values are stored as given, with no checks for range or null.
            get;
            set;
        }

        /// <summary>
        /// Implements the <see cref="IEAircaftClimbPerformance.DistanceCovered"/> member
        /// </summary>
        public ASLength DistanceCovered
        {
            get;
            set;
        }

        /// <summary>
        /// Implements the <see cref="IEAircaftClimbPerformance.ClimbTime"/> member
        /// </summary>
        public ASTime ClimbTime
        {
            get;
            set;
        }

        /// <summary>
        /// Overides the <see cref="object.ToString()"/> member
        /// </summary>
        public override string ToString()
        {
            // In interpolation an unset value prints as empty text, for example "Time: , Distance:
            // , Fuel: ".
            return $"Time: {ClimbTime}, Distance: {DistanceCovered}, Fuel: {ClimbFuel}";
        }
    }
}
