using System;
using System.Collections.Generic;
using SelnoTix.Domain.ASFlight.Entity.Email;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.DataReload;
using SelnoTix.Domain.DataReloadStrategies;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Foundation.PelroVo;
using SelnoTix.Utility.ASGenericConverters;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.ASFlight.Mediator.Adapters.Email
{
    /// <summary>
    /// Source of the e-mail rows that the manager reads (implemented by MEmailCSVAdapter).
    /// </summary>
    public interface IMEmailAdapter
    {
        IEnumerable<EEmail> GetEmails();
    }
}
