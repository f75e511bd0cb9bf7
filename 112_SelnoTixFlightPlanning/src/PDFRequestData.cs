/*
 * Holds the identifying fields shared by PDF viewer requests, plus a single-engine-operations
 * variant that adds an airport list, a flight-level band and the route. Initialize reads a
 * controller's flight specification: the base sets the flight name, scheduled departure time and
 * departure/destination codes, and the derived class calls it first before filling its own fields.
 * Equals and GetHashCode are overridden together over the same fields. Equals(object) demands the
 * exact runtime type, so instances of different classes never compare equal. Route and ATCRoute
 * are linked: assigning Route pulls in its ATC route string, and comparisons use ATCRoute only
 * alongside a non-null Route.
 */
using SelnoTix.Controller.FlightDataController;
using SelnoTix.Domain.ASFlight.Entity.SingleEngineOps;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASRoute;
using System;
using System.Linq;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.PDFViewerRequestData;

namespace SelnoTix.FlightPlanning
{
    public class PDFRequestData : IEPDFRequestData
    {
        protected bool Equals(PDFRequestData other)
        {
            // Makes four ordinal string comparisons; derived classes call this through base.Equals
            // to cover the shared part of their identity.
            return string.Equals(FltName, other.FltName) && string.Equals(STD, other.STD) && string.Equals(DepAPT, other.DepAPT) && string.Equals(DestAPT, other.DestAPT);
        }

        public override int GetHashCode()
        {
            // Uses the same four fields as Equals, with null contributing 0, so equal requests
            // hash alike.
            return (((((FltName != null ? FltName.GetHashCode() : 0) * 397) ^ (STD != null ? STD.GetHashCode() : 0)) * 397) ^ (DepAPT != null ? DepAPT.GetHashCode() : 0)) * 397 ^ (DestAPT != null ? DestAPT.GetHashCode() : 0);
        }

        #region Properties
        public string FltName { get; set; }

        public string STD { get; set; }

        public string DepAPT { get; set; }

        public string DestAPT { get; set; }
        #endregion

        /// <summary>
        /// Virtual so derived requests can run this first and then add their own fields. The
        /// controller must not be null, while a null flight specification leaves the placeholder
        /// values.
        /// </summary>
        public virtual void Initialize(CFlightDataController controller)
        {
            // "???" marks a request built without a flight specification.
            FltName = "???";
            STD = "";
            DepAPT = "";
            DestAPT = "";

            if (controller.FlightSpec != null)
            {
                EFlightSpecification flightSpec = controller.FlightSpec;

                // Joins the flight number, departure and destination with hyphens; a missing
                // airport leaves its segment empty, as in "123-AAAA-".
                FltName = $"{flightSpec.FLTNumber}-{flightSpec.DepartureAirport?.Identifier}-{flightSpec.DestinationAirport?.Identifier}";
                // Produces twelve digits for year, month, day, hour and minute, with no
                // separators.
                STD = flightSpec.DepartureTime.ToString("yyyyMMddHHmm");

                if (flightSpec.DepartureAirport != null)
                {
                    DepAPT = flightSpec.DepartureAirport.Identifier;
                }
                if (flightSpec.DestinationAirport != null)
                {
                    DestAPT = flightSpec.DestinationAirport.Identifier;
                }
            }
        }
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
            return Equals((PDFRequestData)obj);
        }
    }

    public class SingleEngineOpsPDFRequestData : PDFRequestData, IESingleEngineOpsPDFRequestData
    {
        protected bool Equals(SingleEngineOpsPDFRequestData other)
        {
            // Beyond the base fields, two requests match only if their airport list, flight levels
            // and route all agree.
            return base.Equals(other) && string.Equals(SingleEngineOpsAptICAOs, other.SingleEngineOpsAptICAOs) && string.Equals(MinFL, other.MinFL) && string.Equals(MaxFL, other.MaxFL) && AreRoutesEqual(this, other);
        }

        /// <summary>
        /// Two null routes count as equal, but one null route does not; only when both exist are
        /// the routes and their ATC route strings compared.
        /// </summary>
        private bool AreRoutesEqual(SingleEngineOpsPDFRequestData thisData, SingleEngineOpsPDFRequestData otherData)
        {
            if (thisData == null || otherData == null)
            {
                return thisData == null && otherData == null;
            }

            if (thisData.Route == null || otherData.Route == null)
            {
                return thisData.Route == null && otherData.Route == null;
            }

            return thisData.Route.Equals(otherData.Route) && string.Equals(thisData.ATCRoute , otherData.ATCRoute );
        }

        public override int GetHashCode()
        {
            // Includes ATCRoute only when Route is set, matching AreRoutesEqual, which ignores
            // ATCRoute for null routes.
            return ((((((((base.GetHashCode() * 397) ^ (SingleEngineOpsAptICAOs != null ? SingleEngineOpsAptICAOs.GetHashCode() : 0)) * 397) ^ (MinFL != null ? MinFL.GetHashCode() : 0)) * 397) ^ (MaxFL != null ? MaxFL.GetHashCode() : 0)) * 397) ^ (Route != null ? Route.GetHashCode() : 0)) * 397 ^ (Route != null && ATCRoute != null ? ATCRoute.GetHashCode() : 0);
        }

        #region Properties
        public string MinFL { get; set; }

        public string MaxFL { get; set; }

        private EFlightRoute m_Route;
        public EFlightRoute Route
        {
            get
            {
                return m_Route;
            }
            // ATCRoute is read once here. Assigning null leaves the earlier ATCRoute in place,
            // which equality and hashing then ignore.
            set
            {
                m_Route = value;
                if (m_Route != null)
                {
                    ATCRoute = m_Route.ATCRoute;
                }
            }
        }

        public string ATCRoute { get; private set; }

        public string SingleEngineOpsAptICAOs { get; set; }
        #endregion

        public override void Initialize(CFlightDataController controller)
        {
            base.Initialize(controller);

            SingleEngineOpsAptICAOs = "";
            MinFL = "10";
            MaxFL = "999";
            // Goes through the setter, so a reused instance drops its old route before a new one
            // may be assigned below.
            Route = null;

            if (controller.FlightSpec != null)
            {
                EFlightSpecification flightSpec = controller.FlightSpec;
                if (flightSpec.DestinationSingleEngineOpsData != null &&
                    flightSpec.DestinationSingleEngineOpsData.SingleEngineOpsAirportList != null)
                {
                    // Appends each single-engine-ops airport's identifier in list order, with no
                    // separator.
                    flightSpec.DestinationSingleEngineOpsData.SingleEngineOpsAirportList.ToList()
                        .ForEach(a => SingleEngineOpsAptICAOs += a.Airport.Identifier);
                }

                // Both bounds take the planned flight level, so the band narrows to that single
                // level. The 10 and 999 defaults remain only when there is no flight
                // specification.
                MinFL = flightSpec.Flightlevel.ToString();

                MaxFL = flightSpec.Flightlevel.ToString();
                Route = flightSpec.FlightRoute;
            }
        }
        /// <summary>
        /// Uses the same exact-type check as the base class before comparing fields.
        /// </summary>
        public override bool Equals( Object obj )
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
            return Equals((SingleEngineOpsPDFRequestData)obj);
        }
    }
}
