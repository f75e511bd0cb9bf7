/*
 * Abstract base for service addresses; it adds nothing and leaves isValid to each subclass.
 */
namespace SelnoTix.Domain.ASLocation
{
	public abstract class MServiceAddress : MAddress
	{
		protected MServiceAddress()
		{
		}
	}
}
