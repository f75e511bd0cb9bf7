/*
 * Current-user location for remarks data. It is a valid user location and is never default,
 * global, shared, complex or configuration.
 */
namespace SelnoTix.Domain.ASLocation
{
    public class MATCRemarksLocation : MCurrentUserLocation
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

        public MATCRemarksLocation()
        {
        }
    }
}
