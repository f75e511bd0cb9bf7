/*
 * Base for all addresses: the public IsValid forwards to the abstract isValid that each kind of
 * address implements.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.ASLocation
{
	public abstract class MAddress : IAddress
	{
		protected abstract bool isValid();

		protected MAddress()
		{
		}

		public bool IsValid 
		{ 
			get
			{
				return isValid();
			}
		}
	}
}
