/*
 * Adds no members and only changes the contract name, to ERAContingency.
 */
namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
    using System.Runtime.Serialization;

    [DataContract(Name = "ERAContingency")]
	public class EDTOContingencyERA : EDTOContingency
	{
	}
}
