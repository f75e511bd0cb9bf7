/*
 * Abstract base for location kinds: subclasses report their kind through the abstract flags. Two
 * locations are equal exactly when their runtime types match, and the hash is taken from the type
 * so that equal objects hash alike.
 */
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.ASLocation
{
    public abstract class MLocation : SelnoTix.Domain.ASInterfaces.EntityInterfaces.ILocation
    {
        public MLocation() { }

        public override bool Equals(object obj)
        {
            // special case reference type 
            if (obj == null || GetType() != obj.GetType())
                return false;

            return true;
        }

        public override int GetHashCode()
        {
            return GetType().GetHashCode();
        }

        public abstract bool IsDefaultLocation { get; }

        public abstract bool IsGlobalLocation { get; }

        public abstract bool IsUserLocation { get; }

        public abstract bool IsSharedCorporateLocation { get; }

        public abstract bool IsComplexLocation { get; }

        public abstract bool IsConfigurationLocation { get; }

        /// <summary>
        /// Each concrete subclass defines its own validity rule.
        /// </summary>
        public abstract bool IsValid { get; }
    }
}
