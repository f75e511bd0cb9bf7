/*
 * Declares one read-only call returning fuel price rows; with no parameters for airport, date or
 * currency, any such selection or conversion happens after the rows are returned.
 */
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.Airport;
using SelnoTix.Domain.ASFlight.Entity.FuelPrice;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.DataReload;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Domain.DataReloadStrategies;
using SelnoTix.Foundation.PelroVo;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASGenericConverters;
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Utility.ASUnits.Currency;
using System;
using System.Collections.Generic;
using System.Globalization;

namespace SelnoTix.Domain.ASFlight.Mediator.Adapters.FuelPrices
{
    /// <summary>
    /// Source of the fuel price rows that the manager reads (implemented by MFuelPriceCSVAdapter).
    /// </summary>
    public interface IMFuelPriceAdapter
    {
        /// <summary>
        /// The result type is IEnumerable, so it may be empty and need not be a stored list;
        /// callers should handle both.
        /// </summary>
        IEnumerable<EFuelPrice> GetFuelPrices();
    }
}
