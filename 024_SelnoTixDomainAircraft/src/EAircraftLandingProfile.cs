/*
 * Landing profile type that adds nothing to EAircraftProfile beyond a public parameterless
 * constructor.
 */
namespace SelnoTix.Domain.Aircraft
{
	public class EAircraftLandingProfile : EAircraftProfile
	{
		public EAircraftLandingProfile() {}
	}
}
