/*
 * Builds and compares the parameters for a NOTAM PDF request. It extends the base flight fields
 * with alternate, FIR, extended-operations and adequate-airport code strings, a flight-level band
 * and three flags. Initialize first lets the base fill the flight name, departure time and
 * endpoints, then resets its own strings and rebuilds them from the controller's flight
 * specification and flight log. Each code string is a plain concatenation of airport identifiers
 * in a fixed order, with no separator. Equality and hashing cover the base fields plus every
 * property declared here, so two requests built from the same flight with the same flags compare
 * equal.
 */
using SelnoTix.Controller.FlightDataController;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.PDFViewerRequestData;
using SelnoTix.NavigationDatabase.Interfaces;
using System;
using System.Linq;

namespace SelnoTix.FlightPlanning
{
    public class NotamPDFRequestData : PDFRequestData, IENotamPDFRequestData
    {
        /// <summary>
        /// Compares the base fields through the base overload, then each added string with ordinal
        /// string.Equals (null equals null) and the three flags. The flags count toward identity
        /// even though Initialize never sets them, so they keep whatever the caller assigned.
        /// </summary>
        protected bool Equals(NotamPDFRequestData other)
        {
            return base.Equals(other) && string.Equals(AlternAptICAOs, other.AlternAptICAOs) && string.Equals(FIRICAOs, other.FIRICAOs) && string.Equals(MinFL, other.MinFL) && string.Equals(MaxFL, other.MaxFL) && string.Equals(EXOPSAltAptICAOs, other.EXOPSAltAptICAOs) && string.Equals(AdeqAptICAOs, other.AdeqAptICAOs) && BoHideFIRNOTAMs.Equals(other.BoHideFIRNOTAMs) && IncludeUsDomesticNotams.Equals(other.IncludeUsDomesticNotams)  && IncludeUsTFR.Equals(other.IncludeUsTFR);
        }

        public override int GetHashCode()
        {
            // Uses the same fields as Equals, each folded in as hash*397 XOR field hash, with null
            // strings counting as 0. The multiplications wrap on overflow in the default unchecked
            // context rather than throwing.
            return ((((((((((((((((base.GetHashCode() * 397) ^ (AlternAptICAOs != null ? AlternAptICAOs.GetHashCode() : 0)) * 397) ^ (FIRICAOs != null ? FIRICAOs.GetHashCode() : 0)) * 397) ^ (MinFL != null ? MinFL.GetHashCode() : 0)) * 397) ^ (MaxFL != null ? MaxFL.GetHashCode() : 0)) * 397) ^ (EXOPSAltAptICAOs != null ? EXOPSAltAptICAOs.GetHashCode() : 0)) * 397) ^ (AdeqAptICAOs != null ? AdeqAptICAOs.GetHashCode() : 0)) * 397) ^ BoHideFIRNOTAMs.GetHashCode()) * 397) ^ IncludeUsDomesticNotams.GetHashCode()) * 397 ^ IncludeUsTFR.GetHashCode();
        }

        #region Properties
        public string AlternAptICAOs { get; set; }

        public string FIRICAOs { get; set; }

        public string MinFL { get; set; }

        public string MaxFL { get; set; }

        public string EXOPSAltAptICAOs { get; set; }

        public string AdeqAptICAOs { get; set; }

        public bool BoHideFIRNOTAMs { get; set; }

        public bool IncludeUsDomesticNotams { get; set; }

        public bool IncludeUsTFR { get; set; }
        #endregion

        public override void Initialize(CFlightDataController controller)
        {
            base.Initialize(controller);

            // Resetting before the appends below keeps repeated Initialize calls on one instance
            // from piling up codes.
            AlternAptICAOs = "";
            FIRICAOs = "";
            // Defaults to a band of 10 to 999, which stays in place here whatever the flight
            // specification holds.
            MinFL = "10";
            MaxFL = "999";
            EXOPSAltAptICAOs = "";
            AdeqAptICAOs = "";

            if (controller.FlightSpec != null)
            {
                EFlightSpecification flightSpec = controller.FlightSpec;

                // Alternates are added in the order ALT1, ALT2, DALT, RCF airport, RCF alternate,
                // ERA, PDP en-route alternate, and absent ones are skipped. For example, ALT1
                // "AAAA" and DALT "BBBB" give "AAAABBBB".
                if (flightSpec.ALT1 != null)
                {
                    AlternAptICAOs = flightSpec.ALT1.Identifier;
                }
                if (flightSpec.ALT2 != null)
                {
                    AlternAptICAOs += flightSpec.ALT2.Identifier;
                }
                if (flightSpec.DALT != null)
                {
                    AlternAptICAOs += flightSpec.DALT.Identifier;
                }
                if (flightSpec.RCFAirport != null)
                {
                    AlternAptICAOs += flightSpec.RCFAirport.Identifier;
                }
                if (flightSpec.RCFAlternate != null)
                {
                    AlternAptICAOs += flightSpec.RCFAlternate.Identifier;
                }
                if (flightSpec.ERAAirport != null)
                {
                    AlternAptICAOs += flightSpec.ERAAirport.Identifier;
                }
                if (flightSpec.PDPEnrouteAlternateAirport != null)
                {
                    AlternAptICAOs += flightSpec.PDPEnrouteAlternateAirport.Identifier;
                }

                // The departure FIR comes first and the destination FIR is appended; null or empty
                // values are left out.
                if (flightSpec.DepartureFIR != null && !String.IsNullOrEmpty(flightSpec.DepartureFIR))
                {
                    FIRICAOs = flightSpec.DepartureFIR;
                }
                if (flightSpec.DestinationFIR != null && !String.IsNullOrEmpty(flightSpec.DestinationFIR))
                {
                    FIRICAOs += flightSpec.DestinationFIR;
                }
                if (flightSpec.ExOPSAirportList != null)
                {
                    flightSpec.ExOPSAirportList
                        .ForEach(a => EXOPSAltAptICAOs += a.Identifier);
                }
            }

            if (controller.FlightLog != null)
            {
                EFlightLog flightLog = controller.FlightLog;

                // Adequate airports come from the flight log, not the flight specification, so
                // they stay empty when the controller has no log.
                if (flightLog != null && flightLog.AdequateAirports != null
                    && flightLog.AdequateAirports.Any())
                {
                    foreach (IAirport adequateAirport in flightLog.AdequateAirports)
                    {
                        AdeqAptICAOs += adequateAirport.Identifier;
                    }
                }
            }
        }
        /// <summary>
        /// Requires the exact runtime type, so a NOTAM request never equals a base or weather
        /// request holding the same values.
        /// </summary>
        public override bool Equals(Object obj)
        {
            if (obj == null)
            {
                return false;
            }
            if (ReferenceEquals(this, obj))
            {
                return true;
            }
            if (obj.GetType() != this.GetType())
            {
                return false;
            }
            return Equals((NotamPDFRequestData)obj);
        }
    }
}
