/*
 * A minimal request carrying only the user and a provider type.
 */
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IERWRequest
    {
        IUser User { get; set; }
        string ProviderType { get; set; }
    }
}
