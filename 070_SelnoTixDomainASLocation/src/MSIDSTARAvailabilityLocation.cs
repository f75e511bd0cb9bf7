/*
 * Current-user location whose overrides keep it valid, not default and not complex; global, shared
 * and configuration come from the base as false.
 */
namespace SelnoTix.Domain.ASLocation
{
    public class MSIDSTARAvailabilityLocation : MCurrentUserLocation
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

        public MSIDSTARAvailabilityLocation()
        {
        }
    }
}
