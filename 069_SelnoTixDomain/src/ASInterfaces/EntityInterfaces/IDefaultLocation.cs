/*
 * An ILocation that also exposes a second ILocation through ActualLocation.
 */
namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IDefaultLocation : ILocation
    {
        ILocation ActualLocation { get; } 
    }
}
