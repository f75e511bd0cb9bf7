/*
 * Runway selection slots, from Departure (0) to TakeOffAlternate (4).
 */
namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public enum RunwaySelectionTypes
    {
        Departure,
        Destination,
        Alternate1,
        Alternate2,
        TakeOffAlternate
    }
}
