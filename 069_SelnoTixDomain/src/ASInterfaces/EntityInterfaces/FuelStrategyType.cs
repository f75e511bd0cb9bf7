/*
 * Names the fuel strategies; Sequential is the only member, so it has value 0.
 */
namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public enum FuelStrategyType
    {
        Sequential
    }
}
