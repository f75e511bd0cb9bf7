/*
 * Two cargo strategies: Sequential, with value 0, and BestCG, with value 1.
 */
namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public enum CargoStrategyType
    {
        Sequential, BestCG
    }
}
