/*
 * A wind type with an integer id, a name and a forecasted flag.
 */
namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IEWindType
    {
        int TypeId { get; }
        string Name { get; }
        bool IsForecastedType { get; }
    }
}
