/*
 * Base for the KPI text formatters: subclasses render a KPI's change from originalValue to value,
 * and two factories pick the subclass from either a KPIType enum or a RouteOptimizationKPIType's
 * numeric Id, falling back to DistanceKPIValueFormatConverter for unlisted cases.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.RouteOptimization;
using SelnoTix.Foundation.ASWebServices.PPSToCrewBriefingServiceReference;

namespace SelnoTix.FlightList.RouteOptimization {
  public abstract class KPIValueFormatConverter {

    /// <summary>
    /// A drop from the original value is shown with a minus sign, a rise with a plus sign.
    /// </summary>
    public const string SIGN_SAVING = "-";
    public const string SIGN_LOSS = "+";

    public abstract string FormatPrimary(RouteOptimizationKPIType kpiType, double value, RouteOptimizationUnit unit, double originalValue);

    public abstract string FormatAdditional(RouteOptimizationKPIType kpiType, double value, RouteOptimizationUnit unit, double originalValue);

    public static KPIValueFormatConverter CreateFormatConverter(KPIType kpiType) {
      switch(kpiType) {
        case KPIType.CO2Savings:
          return (new FuelKPIFormatConverter());
        case KPIType.OverflightCosts:
          return (new OverflightCostKPIFormatConverter());
        case KPIType.StatisticalOperatingCosts:
          return (new CostKPIFormatConverter());
        case KPIType.FlightTime:
          return (new TimeKPIFormatConverter());
        default:
          return (new DistanceKPIValueFormatConverter());
      }
    }

    public static KPIValueFormatConverter CreateFormatConverter(RouteOptimizationKPIType kpiType) {
      // Ids 6 and 7 share the cost formatter; any other Id, including 2 and 3, gets the distance
      // formatter.
      switch(kpiType.Id) {
        case 1:
          return (new DistanceKPIValueFormatConverter());
        case 4:
          return (new TimeKPIFormatConverter());
        case 5:
          return (new FuelKPIFormatConverter());
        case 6:
          return (new CostKPIFormatConverter());
        case 7:
          return (new CostKPIFormatConverter());
        default:
          return (new DistanceKPIValueFormatConverter());
      }
    }

    /// <summary>
    /// Equal values count as a saving: GetSign(50, 50) returns "-", while GetSign(50, 60) returns
    /// "+".
    /// </summary>
    public static string GetSign(double originalValue, double newValue) {
      if(originalValue < newValue) {
        return SIGN_LOSS;
      }
      return SIGN_SAVING;
    }
  }
}
