/*
 * Current-user location for the flight default aircraft configuration: valid, user, not default
 * and not complex, with the other flags false.
 */
namespace SelnoTix.Domain.ASLocation
{
    public class MFlightDefaultAircraftConfigurationLocation : MCurrentUserLocation
    {
        public override bool IsDefaultLocation
        {
            get { return false; }
        }

        public override bool IsComplexLocation
        {
            get { return false; }
        }

        public override bool IsValid
        {
            get { return true; }
        }

        public MFlightDefaultAircraftConfigurationLocation()
        {
        }
    }
}
