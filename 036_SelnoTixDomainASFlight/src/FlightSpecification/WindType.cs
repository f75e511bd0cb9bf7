/*
 * Base class for the wind types, each given by a fixed id, display name and forecast flag.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.ASFlight.FlightSpecification
{
    public abstract class WindType : IEWindType
    {
        public abstract int TypeId { get; }

        public abstract string Name { get; }

        public abstract bool IsForecastedType { get; }

        /// <summary>
        /// Equality depends only on the runtime type, so any two ForecastedWindType instances are
        /// equal. GetHashCode uses the type's hash to stay consistent with this.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (obj == null || this.GetType() != obj.GetType())
            {
                return false;
            }
            else
            {
                return (this.GetType() == obj.GetType());
            }
        }

        public override int GetHashCode()
        {
            return this.GetType().GetHashCode();
        }
    }
}
