/*
 * Declares a single read call returning every en-route alternate row; the interface carries no
 * parameters, change flag or write members, so filtering and caching are not part of this
 * contract.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Domain.ASFlight.Entity.EnRouteAlternate;
using SelnoTix.Domain.ASFlight.Mediator.Adapters;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.DataReload;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Domain.Airport;
using SelnoTix.Domain.DataReloadStrategies;
using SelnoTix.Foundation.PelroVo;
using SelnoTix.Foundation.PelroVo.Exceptions;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASGenericConverters;
using SelnoTix.Utility.ASIoUtility;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.ASFlight.Mediator.Adapters.EnRouteAlternate
{
    /// <summary>
    /// Source of the en-route alternate rows that the manager reads (implemented by MEnRouteAlternateCSVAdapter).
    /// </summary>
    public interface IMEnRouteAlternateAdapter
    {
        /// <summary>
        /// Order and duplicates in the returned sequence are not constrained by this contract, so
        /// callers that need either must enforce it themselves.
        /// </summary>
        IEnumerable<EEnRouteAlternate> GetEnRouteAlternates();
    }
}
