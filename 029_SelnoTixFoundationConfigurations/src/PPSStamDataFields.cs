/*
 * Names fields by position: no member has an explicit value, so each one's underlying int is its
 * zero-based index, and every ValueN placeholder sits exactly at N (Value3 is 3, Value101 is 101).
 */
namespace SelnoTix.Foundation.ConfigurationsFoundation
{
   public enum PPSStamDataFields
   {
      /// <summary>
      /// This line covers 0 to 9; PriceCalcRoutePercentage1Percentage is 6, well apart from the
      /// other route percentages at 45 to 48.
      /// </summary>
      Value0, AirportTemperature, AvoidFIR, Value3, Value4, WPCStatus, PriceCalcRoutePercentage1Percentage, Value7, PriceCalcReferenceRequest, PriceCalcReferenceAirport,
      PriceCalcMaxNMFerry, PriceCalcDiscountInfo, PriceCalcDiscountPercentage, PriceCalcPriceInfo, Value14, Value15, Value16, Value17, Value18, Value19,
      FlightLogTopTextLine1, FlightLogTopTextLine2, FlightLogBottomTextLine1, FlightLogBottomTextLine2, PAXWeightBelow12500, Value25, Value26, Value27, MaxLevels, PriceJetFuelLiter,
      PriceAvGasLiter, LandingCharges, SIDDist, STARDist, Value34, PAXWeightAbove12500, PAXFeeForEachTaxiLeg, FlightLogPrintWindATC, PriceCalcPriceRoundOff, PriceCalcDateType,

      /// <summary>
      /// Route distances are 40 to 43; inserting or reordering any earlier member shifts every
      /// later value.
      /// </summary>
      PriceCalcRoutePercentage1Distance, PriceCalcRoutePercentage2Distance, PriceCalcRoutePercentage3Distance, PriceCalcRoutePercentage4Distance, Value44,
      PriceCalcRoutePercentage2Percentage, PriceCalcRoutePercentage3Percentage, PriceCalcRoutePercentage4Percentage, PriceCalcRoutePercentageAbovePercentage, PriceCalcRouteAdditionalNM, PriceCalcRouteRoundOff,
      /// <summary>
      /// Country1 is 57, so CountryN equals 56 plus N, ending with Country24 at 80.
      /// </summary>
      FlightLogBottomTextLine3, FlightLogBottomTextLine4, ALT2InfoAsStandard, FPLVer, Value55, Value56, Country1, Country2, Country3, Country4, Country5, Country6,
      Country7, Country8, Country9, Country10, Country11, Country12, Country13, Country14, Country15, Country16, Country17, Country18, Country19, Country20, Country21, Country22, Country23, Country24,
      Value81, Value82, Value83, Value84, ChartVer, QBackupDays, Value87, PriceCalcGroundTimePerLeg, Value89, PriceCalcGroundTimeInMins,
      /// <summary>
      /// The last member, Value101, is 101, giving 102 members.
      /// </summary>
      PriceCalcTimeRoundOff, PriceCalcCurrencyRateDividedBy, Value93, ReferenceAirport, Value95, Value96, Value97, Value98, Value99, Value100, Value101
   }
}
