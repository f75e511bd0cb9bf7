/*
 * Declares a point reference that carries only a settable integer identifier.
 */
namespace SelnoTix.Legacy.AutoFastroutingWrapper.Interfaces
{
    public interface IAutoFastroutingWrapperPoint
    {
        int PointId { get; set; }
    }
}
