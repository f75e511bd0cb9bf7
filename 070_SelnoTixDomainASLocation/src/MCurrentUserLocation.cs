/*
 * Location for the current user's data. Every flag is fixed, and only user and valid are true.
 * MAircrafitSpecificUserLocation adds a settable aircraft name and keeps the same flags.
 */
using System;

namespace SelnoTix.Domain.ASLocation
{
	/// <summary>
	/// Several locations in this namespace derive from this class and inherit these answers unless
	/// they override them.
	/// </summary>
	public class MCurrentUserLocation : MLocation
    {
        public MCurrentUserLocation()
        {
        }

        public override bool IsGlobalLocation
        {
            get { return false; }
        }

        public override bool IsUserLocation
        {
            get { return true; }
        }

        public override bool IsSharedCorporateLocation
        {
            get { return false; }
        }

        public override bool IsDefaultLocation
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

    public class MAircrafitSpecificUserLocation : MCurrentUserLocation
    {
        /// <summary>
        /// Stores the name as given, with no check; AircraftName can be replaced later through its
        /// public setter.
        /// </summary>
        public MAircrafitSpecificUserLocation(String aircraftName)
        {
            AircraftName = aircraftName;
        }

        public String AircraftName
        {
            get;
            set;
        }
    }
}
