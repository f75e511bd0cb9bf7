/*
 * WCF contract the client adapter calls; EInstallLogItem is registered so the interface-typed
 * parameter can be serialized.
 */
using System.ServiceModel;
using SelnoTix.Domain.InstallLogItems.Entity;

namespace SelnoTix.Interfaces
{
    [ServiceContract]
    public interface IASInstallLoggerService
    {
        [OperationContract]
        [ServiceKnownType(typeof(EInstallLogItem))]
        void LogInstall(IEInstallLogItem logItem);
    }
}
