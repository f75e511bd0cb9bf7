/*
 * Location for data that is not tied to a user. The only flags it reports true are global and
 * valid, and it needs no account to build.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.ASLocation
{
	/// <summary>
	/// Location for user-independent (global) data.
	/// </summary>
	public class MGlobalLocation : MLocation
    {
        /// <summary>
        /// Several default wrappers in this namespace use a new instance as their wrapped location
        /// and take IsValid true from it.
        /// </summary>
        public MGlobalLocation()
        {
        }

        public override bool IsDefaultLocation
        {
            get { return false; }
        }

        public override bool IsGlobalLocation
        {
            get { return true; }
        }

        public override bool IsUserLocation
        {
            get { return false; }
        }

        public override bool IsSharedCorporateLocation
        {
            get { return false; }
        }

        public override bool IsComplexLocation
        {
            get { return false; }
        }

        public override bool IsConfigurationLocation
        {
            get { return false; }
        }

        public override bool IsValid
        {
            get { return true; }
        }

    }
}
