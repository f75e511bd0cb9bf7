/*
 * Gives current and global domain names and resolves an ILocation to an IAddress.
 */
namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IMLocator
    {
        string CurrentDomain { get; }
        string GlobalDomain { get; }

        IAddress ResolveLocation(ILocation location);
    }
}
