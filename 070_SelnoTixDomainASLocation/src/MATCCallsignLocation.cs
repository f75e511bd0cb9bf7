/*
 * A current-user location for callsign data: a valid user location that is neither default nor
 * complex, with the other flags inherited as false.
 */
namespace SelnoTix.Domain.ASLocation
{
    public class MATCCallsignLocation : MCurrentUserLocation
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

        public MATCCallsignLocation()
        {
        }
    }
}
