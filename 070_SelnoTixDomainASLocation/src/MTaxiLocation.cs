/*
 * Current-user location for taxi data: a valid user location that is neither default nor complex.
 */
namespace SelnoTix.Domain.ASLocation
{
    public class MTaxiLocation : MCurrentUserLocation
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

        public MTaxiLocation()
        {
        }
    }
}
