/*
 * Derives from MGlobalLocation but overrides the flags to report a default, shared corporate and
 * valid location. It is not global, user or complex, and the configuration flag stays false from
 * the base.
 */
namespace SelnoTix.Domain.ASLocation
{
	public class MPPSProgramLocation : MGlobalLocation
	{
		public MPPSProgramLocation()
		{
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
            get { return false; }
        }

        public override bool IsSharedCorporateLocation
        {
            get { return true; }
        }

        public override bool IsComplexLocation
        {
            get { return false; }
        }

		public override bool IsValid
		{
			get { return true; }
		}
	}
}
