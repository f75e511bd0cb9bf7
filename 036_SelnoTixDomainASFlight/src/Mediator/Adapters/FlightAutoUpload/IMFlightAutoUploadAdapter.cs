/*
 * Declares one parameterless call that returns the auto-upload rows; the contract offers no way to
 * filter, add or remove them.
 */
using System;
using System.Collections.Generic;
using SelnoTix.Domain.ASFlight.Entity.FlightAutoUpload;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.DataReload;
using SelnoTix.Domain.ASFlight.Mediator.Adapters;
using SelnoTix.Domain.Airport;
using SelnoTix.Domain.DataReloadStrategies;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Foundation.PelroVo;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.ASFlight.Mediator.Adapters.FlightAutoUpload
{
    /// <summary>
    /// Source of the auto-upload rows that the manager reads (implemented by MFlightAutoUploadCSVAdapter).
    /// </summary>
    public interface IMFlightAutoUploadAdapter
    {
        /// <summary>
        /// Each call yields the complete set as an IEnumerable, which may be deferred, so copy it
        /// before enumerating repeatedly.
        /// </summary>
        IEnumerable<EFlightAutoUpload> GetAutoUploads();
    }
}
