/*
 * Formats flight time KPIs as the change from originalValue to value, in whatever unit the caller
 * supplies.
 */
using SelnoTix.Foundation.ASWebServices.PPSToCrewBriefingServiceReference;
using System;

namespace SelnoTix.FlightList.RouteOptimization {
  public class TimeKPIFormatConverter : KPIValueFormatConverter {

    public override string FormatPrimary(RouteOptimizationKPIType kpiType, double value, RouteOptimizationUnit unit, double originalValue) {
      // Original 95 and value 90 give "saving: 5"; a longer route prints a negative saving.
      return string.Format("{0} saving: {1} {2}", kpiType.Description, Math.Round(originalValue - value, 2), unit.Name);
    }

    public override string FormatAdditional(RouteOptimizationKPIType kpiType, double value, RouteOptimizationUnit unit, double originalValue) {
      // Equal times print "-0", because GetSign treats no change as a saving.
      return string.Format("{0}: {1}{2} {3}", kpiType.Description, GetSign(originalValue, value), Math.Abs(Math.Round(originalValue - value, 2)), unit.Name);
    }
  }
}
