/*
 * Contract for one detail entry of an airport, pairing a header with name, contact fields and
 * remarks, plus four generic text values.
 */
namespace WPFModule.AirportInformation.Services.DataAccess
{
    public interface IDetailsData
    {
        string Header { get; }
        string Name { get; }
        string Telephone { get; }
        string Fax { get; }
        string Email { get; }
        string Remarks { get; }
        string Data1 { get; }
        string Data2 { get; }
        string Data3 { get; }
        string Data4 { get; }
    }
}
