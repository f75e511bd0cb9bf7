/*
 * Current-user location for border intersection permits: a valid user location that is never
 * default or complex, with the global, shared and configuration flags false from the base.
 */
namespace SelnoTix.Domain.ASLocation
{
    public class MBorderIntersectionPermitsLocation : MCurrentUserLocation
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

        public MBorderIntersectionPermitsLocation()
        {
        }
    }
}
