/*
 * Names a load type by a read-only integer id and a name.
 */
namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IELoadType
    {
        int TypeId { get; }
        string Name { get; }
    }
}
