/*
 * Tank emptying choices, with NonZeroTanks and Normal pinned to 3 and 4.
 */
namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public enum TankEmptyType
    {
        BothFuelBallast,
        OnlyFuel,
        OnlyBallast,
        NonZeroTanks = 3,
        Normal = 4,
    }
}
