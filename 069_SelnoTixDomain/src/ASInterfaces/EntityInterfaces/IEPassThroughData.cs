/*
 * Holds a string key and value pair; IEScheduledFlightAuto keeps a list of these.
 */
namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IEPassThroughData
    {
        string KeyName { get; set; }
        string Value { get; set; }
    }
}
