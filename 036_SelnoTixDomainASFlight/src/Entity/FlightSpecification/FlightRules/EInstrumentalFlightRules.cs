/*
 * Formats filing fields for instrument flight rules. The route is trimmed and passed to
 * Parsing.RemoveCRLFFromATCString, and other info comes from the flight log's parent ATCItem18.
 * Flight levels are written as "S" with four digits for metric levels, or as "F" or "A" with three
 * digits otherwise, and speed passes through unchanged.
 */
namespace SelnoTix.Domain.ASFlight.Entity.FlightSpecification.FlightRules
{
    using System;

    using SelnoTix.Business.Logic.Aviation.Route;
    using SelnoTix.Domain.ASFlight.FlightSpecification;
    using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
    using SelnoTix.Domain.ASRoute;
    using SelnoTix.Utility.ASErrorHandling;
    using SelnoTix.Utility.ASUnits.Pressure;

    public class EInstrumentalFlightRules : EFlightRule
    {
        public override string FormatATCRoute(string atcRoute)
        {
            return this.FormatRouteString(atcRoute);
        }

        private string FormatRouteString(string atcRoute)
        {
            // A null route becomes an empty string, and surrounding whitespace is trimmed before
            // the helper is called.
            return Parsing.RemoveCRLFFromATCString(atcRoute == null ? string.Empty : atcRoute.Trim());
        }

        private string FormatRouteString(EFlightSpecification flightSpec, string atcRoute, ASFlightLevel atcFlightlevel)
        {
            return atcRoute.Replace("\r\n", " ").Replace("  ", " ");
        }

        public override string FormatOtherInfo(IFlightLog otherInfo)
        {
            ASLogManager.Instance.GetLogger(typeof(EInstrumentalFlightRules)).Debug("Formatting Other Info");
            // otherInfo, its Parrent and ATCItem18 are all dereferenced here, so each must be
            // non-null.
            return otherInfo.Parrent.ATCItem18.ToString();
        }

        public override string FormatFlightLevel(ASFlightLevel flightLevel)
        {
            string filingFlightLevel = "";

            ASLogManager.Instance.GetLogger(typeof(EInstrumentalFlightRules)).Debug("Formatting Flightlevel");
            // The runtime type decides the prefix. A metric level of 350 gives "S0350" through D4
            // padding, and any other level of 90 gives "F090". Values wider than the padding print
            // in full, so 1000 gives "F1000".
            if (flightLevel is ASMetricFlightLevel)
            {
                ASMetricFlightLevel mFlightLevel = flightLevel as ASMetricFlightLevel;
                filingFlightLevel = string.Format("S{0}", mFlightLevel.MetricLevel.ToString("D4"));
            }
            else
            {
                filingFlightLevel = string.Format("F{0}", flightLevel.Level.ToString("D3"));
            }

            return filingFlightLevel;
        }

        public override string FormatFlightLevel(ASFlightLevel flightLevel, FilingFlightLevelUnit flightLevelUnit)
        {
            string filingFlightLevel = "";

            ASLogManager.Instance.GetLogger(typeof(EInstrumentalFlightRules)).Debug("Formatting Flightlevel using given flight level unit.");
            // Here the caller's unit decides, not the runtime type. StandardMetric expects an
            // ASMetricFlightLevel. PlainAltitude uses Level with an "A" prefix, so 45 gives
            // "A045". Any other unit leaves the result empty.
            if (flightLevelUnit == FilingFlightLevelUnit.StandardMetric)
            {
                ASMetricFlightLevel mFlightLevel = flightLevel as ASMetricFlightLevel;
                filingFlightLevel = string.Format("S{0}", mFlightLevel.MetricLevel.ToString("D4"));
            }
            else if (flightLevelUnit == FilingFlightLevelUnit.FlightLevel)
            {
                filingFlightLevel = string.Format("F{0}", flightLevel.Level.ToString("D3"));
            }
            else if (flightLevelUnit == FilingFlightLevelUnit.PlainAltitude)
            {
                filingFlightLevel = string.Format("A{0}", flightLevel.Level.ToString("D3"));
            }

            return filingFlightLevel;
        }

        public override string FormatSpeed(string speed)
        {
            return speed;
        }

        public override IEFlightRules Clone()
        {
            // The copy carries both Speed and Flightlevel.
            return new EInstrumentalFlightRules { Speed = this.Speed, Flightlevel = this.Flightlevel };
        }

        public override string ShortName => "I";
    }
}
