/*
 * Default location for the flight default aircraft configuration, wrapping a shared corporate
 * location for the account. Its flags are constants, true only for default, user and valid.
 */
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.ASLocation
{
    public class MFlightDefaultAircraftConfigurationDefaultLocation : MDefaultLocation
    {
        /// <summary>
        /// Private; Create builds the shared corporate location and this wrapper together and
        /// returns the result as an MLocation.
        /// </summary>
        private MFlightDefaultAircraftConfigurationDefaultLocation(IAccount account)
            : base(new MSharedCorporateLocation(account))
        {
        }

        public static MLocation Create(IAccount account)
        {
            return new MFlightDefaultAircraftConfigurationDefaultLocation(account);
        }

        public override bool IsDefaultLocation
        {
            get { return true; }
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

        public override bool IsComplexLocation
        {
            get { return false; }
        }

        public override bool IsConfigurationLocation
        {
            get { return false; }
        }

        /// <summary>
        /// Constant, so the wrapped location's own validity, which MDefaultLocation would report,
        /// is ignored.
        /// </summary>
        public override bool IsValid
        {
            get { return true; }
        }
    }
}
