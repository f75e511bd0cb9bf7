/*
 * Three response kinds, Any, Value and Section, with implicit values 0 to 2.
 */
namespace SelnoTix.Domain.ASFlight
{
    public enum ResponseType
    {
        Any,
        Value,
        Section
    } ;
}
