/*
 * Counter that the And and Or rule chains raise on search objects that match.
 */
namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IMatchWeightEnabledEntity
    {
        int MatchWeight { get; set; }
    }
}
