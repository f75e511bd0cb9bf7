/*
 * Declares a settable account shape holding an ICAO identifier and a name.
 */
namespace SelnoTix.Legacy.AutoFastroutingWrapper.Interfaces
{
    public interface IAutoFastroutingWrapperAccount
    {
        string IcaoIdentifier { get; set; }
        string Name { get; set; }
    }
}
