/*
 * Declares a procedure reference made of settable airport, procedure and enroute point identifier
 * strings.
 */
namespace SelnoTix.Legacy.AutoFastroutingWrapper.Interfaces
{
    public interface IAutoFastroutingWrapperProcedureIdentifier
    {
        string AirportIdentifier { get; set; }
        string ProcedureIdentifier { get; set; }
        string EnroutePointIdentifier { get; set; }
    }
}
