/*
 * Declares read-only runway name and length, both held as strings.
 */
namespace WPFModule.AirportInformation.Services
{
    public interface IRunway
    {
        string Name { get; }
        string Length { get; }
    }
}
