/*
 * A crew member for recalculation, given by a name and a type string.
 */
namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IERecalcCrewMember
    {
        string Name { get; set; }
        string Type { get; set; }
    }
}
