/*
 * Builds a KPI value from a KPI definition by copying the definition's KPIType and filling in the
 * value, original value and unit. The owning route id defaults to 0 when the caller does not
 * supply one. A null definition throws ArgumentNullException.
 */
using System;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.RouteOptimization;
using SelnoTix.Domain.RouteOptimization.Entity;

namespace SelnoTix.Domain.RouteOptimization.Common
{
    public static class Extensions
    {
        public static IEKPIValue CreateValue(this IEKPIDefinition definition, double value, double originalValue, UnitType unitType, int optimizedRouteId = 0)
        {
            if (definition == null)
            {
                throw new ArgumentNullException(nameof(definition));
            }

            return new EKPIValue
            {
                KPIType = definition.KPIType,
                OptimizedRouteId = optimizedRouteId,
                UnitType = unitType,
                Value = value,
                OriginalValue = originalValue
            };
        }
    }
}
