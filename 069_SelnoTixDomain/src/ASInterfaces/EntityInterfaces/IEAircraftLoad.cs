using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
	/// <summary>
	/// One load figure; Type states which quantity Value measures.
	/// </summary>
	public interface IEAircraftLoad
	{
		ELoadTypes Type { get; }

		/// <summary>
		/// Gets the value of the load
		/// </summary>
		ASMass Value { get;  } 
	}
}
