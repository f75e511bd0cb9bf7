using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.ASFlight.Entity.FlightFuelRules;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.DataReload;
using SelnoTix.Domain.DataReloadStrategies;
using SelnoTix.Foundation.PelroVo;
using SelnoTix.Utility.ASGenericConverters;
using SelnoTix.Utility.ASIoUtility;
using System;
using System.Collections.Generic;

namespace SelnoTix.Domain.ASFlight.Mediator.Adapters.FuelRules
{
    /// <summary>
    /// Source of the fuel rules rows that the manager reads (implemented by MFuelRulesCsvAdapter).
    /// </summary>
    public interface IMFuelRulesAdapter
    {
        IEnumerable<EFuelRule> GetFuelRules();
    }
}
