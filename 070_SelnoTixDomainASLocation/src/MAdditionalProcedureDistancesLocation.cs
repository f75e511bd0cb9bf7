/*
 * Current-user location for additional procedure distances. Its overrides keep it a valid user
 * location that is neither default nor complex, and the global, shared and configuration flags
 * stay false.
 */
namespace SelnoTix.Domain.ASLocation
{
    public class MAdditionalProcedureDistancesLocation : MCurrentUserLocation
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

        public MAdditionalProcedureDistancesLocation()
        {
        }
    }
}
