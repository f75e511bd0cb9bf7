/*
 * Current-user location that never reports as default or complex and is always valid; its other
 * flags come from MCurrentUserLocation.
 */
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.ASLocation.Location.Derived_Location_types
{
    public class MAdditionalAirportInformationLocation : MCurrentUserLocation
    {
        public override bool IsDefaultLocation
        {
            get { return false; }
        }

        public override bool IsComplexLocation
        {
            get { return false; }
        }

        /// <summary>
        /// No state is checked here.
        /// </summary>
        public override bool IsValid { get { return true; } }
        public MAdditionalAirportInformationLocation() : base() { }
    }
}
