/*
 * Defines passenger categories, load types and load strategies, where several names are aliases
 * sharing another member's value.
 */
namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public enum PaxTypes
    {
        Default,
        Adult,
        Male,
        Female,
        Child,
        Infant,
        HalfAdult,
        /// <summary>
        /// BLUE is pinned to 7, which makes Total 8. Children and Infants reuse Child (4) and
        /// Infant (5).
        /// </summary>
        BLUE = 7,
        Total,
        Children = Child,
        Infants = Infant,
    }

    public enum PaxLoadType
    {
        Standard,
        Adult,
        PaxCompartments = 2,
        /// <summary>
        /// Every load type name resolves to 0, 1 or 2, so converting a value back to a name gives
        /// one of several aliases.
        /// </summary>
        StandardPaxLoad = Standard,
        AdultLoad = Adult,
        Simple = Standard,
        DividedAndDistributed = PaxCompartments,
        STANDARD_PAXLOAD = Standard,
        ADULT_PAXLOAD = Adult,
    }

    public enum PaxLoadStrategyType
    {
        Sequential,
        BestCG,
        EvenlySpread
    }
}
