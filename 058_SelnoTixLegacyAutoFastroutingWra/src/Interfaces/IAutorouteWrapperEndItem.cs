/*
 * Declares a route end point identified only by a settable integer point id.
 */
namespace SelnoTix.Legacy.AutoFastroutingWrapper.Interfaces
{
    public interface IAutorouteWrapperEndItem
    {
        int PointId { get; set; }
    }
}
