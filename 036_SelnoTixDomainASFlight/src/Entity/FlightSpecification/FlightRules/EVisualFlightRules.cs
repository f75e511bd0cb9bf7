/*
 * Formats filing fields for visual flight rules. Route and other info are handled as for
 * instrument rules, every flight level is the literal "VFR", and speed is capped at "N0180".
 */
namespace SelnoTix.Domain.ASFlight.Entity.FlightSpecification.FlightRules
{
    using System;

    using SelnoTix.Business.Logic.Aviation.Route;
    using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
    using SelnoTix.Domain.ASRoute;
    using SelnoTix.Utility.ASErrorHandling;
    using SelnoTix.Utility.ASUnits.Pressure;

    public class EVisualFlightRules : EFlightRule
    {
        public override string FormatATCRoute(string atcRoute)
        {
            return this.FormatRouteString(atcRoute);
        }

        private string FormatRouteString(string atcRoute)
        {
            return Parsing.RemoveCRLFFromATCString(atcRoute == null ? string.Empty : atcRoute.Trim());
        }

        public override string FormatOtherInfo(IFlightLog flightLog)
        {
            ASLogManager.Instance.GetLogger(typeof(EVisualFlightRules)).Debug("Formatting Other Info");
            return flightLog.Parrent.ATCItem18.ToString();
        }

        public override string FormatFlightLevel(ASFlightLevel flightLevel)
        {
            return "VFR";
        }

        public override string FormatFlightLevel(ASFlightLevel flightLevel, FilingFlightLevelUnit flightLevelUnit)
        {
            return "VFR";
        }

        public override string FormatSpeed(string speed)
        {
            // The cap uses an ordinal string comparison, so it acts numerically only for the same
            // prefix and width. "N0200" becomes "N0180" and "N0150" is kept, but "K0300" is also
            // kept because "K" sorts before "N". A null speed compares lower and comes back as
            // null.
            if (string.Compare(speed, "N0180", StringComparison.Ordinal) > 0)
            {
                return "N0180";
            }

            return speed;
        }

        public override IEFlightRules Clone()
        {
            return new EVisualFlightRules { Speed = this.Speed, Flightlevel = this.Flightlevel };
        }

        public override string ShortName => "V";
    }
}
