/*
 * Declares one parameterless read of the no-upload rows, shaped like the auto-upload contract but
 * with its own entity type, so the two lists are fetched and handled separately.
 */
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.Airport;
using SelnoTix.Domain.ASFlight.Entity.FlightNoUpload;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.DataReload;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Domain.DataReloadStrategies;
using SelnoTix.Foundation.PelroVo;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASGenericConverters;
using SelnoTix.Utility.ASIoUtility;
using System;
using System.Collections.Generic;

namespace SelnoTix.Domain.ASFlight.Mediator.Adapters.FlightNoUploads
{
    /// <summary>
    /// Source of the no-upload rows that the manager reads (implemented by MFlightNoUploadsCSVAdapter).
    /// </summary>
    public interface IMFlightNoUploadsAdapter
    {
        /// <summary>
        /// No filter arguments: the full set comes back and any selection by flight or airport is
        /// left to the caller.
        /// </summary>
        IEnumerable<EFlightNoUpload> GetNoUploads();
    }
}
