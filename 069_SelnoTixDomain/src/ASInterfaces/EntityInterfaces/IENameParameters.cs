/*
 * Holds the names used for the male, female, child and infant passenger types.
 */
namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IENameParameters
    {
        string MalePaxTypeName { get; set; }

        string FemalePaxTypeName { get; set; }

        string ChildrenPaxTypeName { get; set; }

        string InfantPaxTypeName { get; set; }
    }
}
