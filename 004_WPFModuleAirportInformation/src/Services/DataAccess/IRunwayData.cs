/*
 * Minimal runway record: a name and a length, both as strings.
 */
namespace WPFModule.AirportInformation.Services.DataAccess
{
    public interface IRunwayData
    {
        string Name { get; }
        string Length { get; }
    }
}
