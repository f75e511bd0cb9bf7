/*
 * Bit flags for route kinds, each base flag carrying Description text, plus alias names that share
 * the same values.
 */
using System;
using System.ComponentModel;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    [Flags]
    public enum RouteTypeFlags
    {
        [Description("Inapplicable")]
        Inapplicable = 0,

        [Description("Company Routes")]
        Company = 1,

        [Description("Custom Route")]
        Custom = 2,

        [Description("FastRouting")]
        FastRouting = 4,

        [Description("Route Service Route")]
        RouteService = 8,

        [Description("Auto Route")]
        AutoRoute = 16,

        /// <summary>
        /// 0x9 is Company (1) plus RouteService (8), so Custom, FastRouting and AutoRoute fall
        /// outside AllUserSelectable.
        /// </summary>
        [Description("All")]
        AllUserSelectable = 0x9,

        [Description("CFMU Routes")]
        CFMU = 32,

        [Description("AIRAC Routes")]
        AIRACRoutes = 64,

        // The names the route data controllers give the same flags
        None = Inapplicable,
        /// <summary>
        /// The aliases carry no Description attribute of their own and reuse values above. For
        /// example, DirectRoute is 8 and SavedRoute is 2.
        /// </summary>
        StandardRoute = Company,
        DirectRoute = RouteService,
        Auto = AutoRoute,
        P = FastRouting,
        // FlightPlanning's route type selector
        CompanyRoute = Company,
        SavedRoute = Custom
    }
}
