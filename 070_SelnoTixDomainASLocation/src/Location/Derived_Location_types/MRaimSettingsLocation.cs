/*
 * Current-user location that never reports as default or complex and is always valid.
 */
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.ASLocation.Location.Derived_Location_types
{
    public class MRaimSettingsLocation : MCurrentUserLocation
    {
        public override bool IsDefaultLocation
        {
            get { return false; }
        }

        public override bool IsComplexLocation
        {
            get { return false; }
        }

        public override bool IsValid { get { return true; } }

        /// <summary>
        /// Implicitly calls the parameterless base constructor and adds no state of its own.
        /// </summary>
        public MRaimSettingsLocation()
        {
        }
    }
}
