/*
 * A named crew role with a CrewType and a weight; it redeclares Equals and GetHashCode.
 */
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
	public interface IECrewRole
	{	
		bool Equals(object obj);

		int GetHashCode();

		string Name { get; set; }

		CrewType Type { get; set; }

		ASMass Weight { get; set; }
	}
}
