using System.ServiceModel;

namespace SelnoTix.Interfaces
{
    /// <summary>
    /// Client channel of the install-logger service: the contract plus channel control, so a
    /// created channel can be closed and disposed after one call.
    /// </summary>
    public interface IASInstallLoggerServiceChannel : IASInstallLoggerService, IClientChannel
    {
    }
}
