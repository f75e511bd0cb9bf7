/*
 * Current-user location for via and not-via data: valid, user, and never default or complex.
 */
namespace SelnoTix.Domain.ASLocation
{
    public class MViaNotViaLocation : MCurrentUserLocation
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

        public MViaNotViaLocation()
        {
        }
    }
}
