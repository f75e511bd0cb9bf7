/*
 * Part of the flight specification that handles identity, labels and crew-briefing change
 * tracking. Equality and the identifier both come from UniqueId. GetATCRoute picks which ATC route
 * string of a route to use. Several properties build text keys from the callsign, departure time,
 * airports, account and tail number. The flight level at a decision point is read from the
 * resolved route. SetUniqueValuesUploadedToCrewBriefing stores the key values so that
 * UniqueValuesChanged can later compare them with the current ones.
 */
using SelnoTix.Business.Logic.Aviation.Route.RouteEntities;
using SelnoTix.Domain.ASFlight.FlightCalculation;
using SelnoTix.Utility.ASGeometry;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASLocation;
using SelnoTix.Domain.ASRoute;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utilities.ASDesignPatterns.TransactionControl;
using SelnoTix.Utility.ASGenericConverters;
using SelnoTix.Utility.WelnoRex;
using ASInterfaces.UserInterfaces;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Text;

namespace SelnoTix.Domain.ASFlight.FlightSpecification
{
    public partial class EFlightSpecification : IEFlightSpecification, INotifyPropertyTransactionEnabledObject, ITransactionEnabledObject, INotifyPropertyChanged, IDataErrorInfo, IEquatable<EFlightSpecification>, Identifiable<Guid>
    {
        public bool Equals(EFlightSpecification other)
        {
            // Identity rests on UniqueId alone, so two specifications with different contents but
            // the same UniqueId count as equal; a null argument gives false.
            return other != null && UniqueId == other.UniqueId;
        }


        /// <summary>
        /// Returns the same UniqueId that Equals compares, so identity through
        /// Identifiable&lt;Guid&gt; and through IEquatable agree.
        /// </summary>
        public Guid GetIdentifier()
        {
            return UniqueId;
        }



        public bool DisableFLOMTableCalculation { get; set; }

        public bool DisableOverflightCostCalculation { get; set; }

        public bool DisableAdequateAirportSearch { get; set; }

        /// <summary>
        /// Gets or sets price of fuel at the time of flight at departure
        /// </summary>
        public double DepartureFuelPrice { get; set; }

        /// <summary>
        /// Gets or sets price of fuel at the time of flight at destination
        /// </summary>
        public double DestinationFuelPrice { get; set; }

        public string RWATLR { get; set; }

        public IEMelSpecification MelSpecification { get; set; }

        public IEFuelStatistic FuelStatistic { get; set; }

        public IEFuelRule FuelRule { get; set; }

        public int? AdditionalSIDDistance { get; set; }

        public int? AdditionalSTARDistance { get; set; }

        public int? AdditionalDEPALT1Distance { get; set; }

        public int? AdditionalSTARAlt1Distance { get; set; }

        public int? AdditionalDEPALT2Distance { get; set; }

        public int? AdditionalSTARAlt2Distance { get; set; }

        public int? AdditionalDEPTOALTDistance { get; set; }

        public int? AdditionalSTARTOAltDistance { get; set; }

        /// <summary>
        /// Any route that is not an EFlightRoute, null included, gives an empty string. When the
        /// route holds a non-empty CalculatedATCRoute, the Include*InATCRoute flags are ignored and
        /// only useSpecifiedRoute chooses between the calculated route and the one without
        /// SID/STAR.
        /// </summary>
        public string GetATCRoute(IEFlightRoute route, bool useSpecifiedRoute = false)
        {
            if (!(route is EFlightRoute castedRoute))
            {
                return String.Empty;
            }

            // use calculated route
            if (!String.IsNullOrEmpty(castedRoute.CalculatedATCRoute))
            {
                if (useSpecifiedRoute)
                {
                    return castedRoute.ATCRouteWithoutSIDSTAR;
                }
                else
                {
                    return castedRoute.CalculatedATCRoute;
                }
            }
            else
            {
                // no cached route available -> use full, specified route without modifications
                if (IncludeSIDSTARInATCRoute || (IncludeSIDInATCRoute && IncludeSTARInATCRoute))
                {
                    // Reached when the combined flag is set or when both separate SID and STAR
                    // flags are set, so the unmodified route with both procedures is returned.
                    return castedRoute.ATCRoute;
                }
                else if (IncludeSIDInATCRoute || IncludeSTARInATCRoute)
                {
                    // Only one of the two flags is set here. For example, SID off and STAR on
                    // gives the route without SID, and SID on and STAR off gives the route without
                    // STAR.
                    if (!IncludeSIDInATCRoute)
                    {
                        return castedRoute.ATCRouteWithoutSID;
                    }
                    else
                    {
                        return castedRoute.ATCRouteWithoutSTAR;
                    }
                }
                else
                {
                    return castedRoute.ATCRouteWithoutSIDSTAR;
                }
            }
        }   

        public PPSCalcUploadType CalcUploadType { get; set; }

        public string UploadReason { get; set; }

        public string FooterTextPart { get; set; }

        public List<IEPassThroughData> PassThroughDataList { get; set; }

        public string URFMilitaryId
        {
            get
            {
                return m_URFMilitaryId;
            }
            set
            {
                // The field is assigned inside a property transaction opened under this property's
                // name, and Commit is called only after the assignment.
                using (ASPropertyAutoTransaction transaction = ASPropertyAutoTransaction.BeginTransaction(this, "URFMilitaryId"))
                {
                    m_URFMilitaryId = value;
                    transaction.Commit();
                }
            }
        }

        /// <summary>
        /// Added for URF to store user URF identifier to the flight specification to send it to the PPS again if recalculate flight or updated runways.
        /// </summary>
        public string URFId
        {
            get
            {
                return m_URFId;
            }
            set
            {
                using (ASPropertyAutoTransaction transaction = ASPropertyAutoTransaction.BeginTransaction(this, "URFId"))
                {
                    m_URFId = value;
                    transaction.Commit();
                }
            }
        }

        /// <summary>
        /// In case that flight specification created from external data the external identifier of the flight will be store in this property
        /// example: CEF ID: CIOR APP ERPOB
        /// </summary>
        public string ExternalFlightId { get; set; }

        /// <summary>
        /// In case that flight specification created from external flight schedule with ID, the flight schedule ID wil be stored in this property
        /// </summary>
        public int ScheduleFlightId { get; set; }

        public Guid Gufi { get; private set; }

        public Guid TelemetryIdentifier { get; set; }

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// The property names are plain strings, so renaming one of these properties without
        /// editing this array would leave the old name here.
        /// </summary>
        private static readonly string[] ValidatedProperties =
        {
            "DepartureTime",
            "Aircraft",
            "DepartureAirport",
            "DestinationAirport",
            "Flightlevel",
            "FLTNumber"
        };

        public string PerformanceReportFlightSpecDetails
        {
            get
            {
                // Gives an empty string unless performance reporting is switched on and the
                // account ICAO id, MagicStringWithTime and the tail number are all non-empty.
                // Otherwise the three parts are joined with single spaces, as in "ABC
                // CALL-yyyyMMdd-HHmm-DEP-DST TAIL".
                if (!PerformanceReportLogger.UsePerformanceReport ||
                    String.IsNullOrEmpty(MagicStringWithTime) ||
                    String.IsNullOrEmpty(User.CurrentAccount.ICAO_ID) ||
                    String.IsNullOrEmpty(Aircraft?.TailNumber))
                {
                    return "";
                }

                StringBuilder flightSpecInfo = new StringBuilder();
                flightSpecInfo.Append(User.CurrentAccount.ICAO_ID + " ");
                flightSpecInfo.Append(MagicStringWithTime + " ");
                flightSpecInfo.Append(Aircraft.TailNumber);

                return flightSpecInfo.ToString();
            }
        }

        public string MagicStringWithTime
        {
            get
            {
                // Only null is checked, so an empty callsign still produces a key, one that begins
                // with "-".
                if (ATCCallsign == null ||
                    DepartureAirport == null ||
                    DestinationAirport == null)
                {
                    return "";
                }

                StringBuilder mg = new StringBuilder();
                mg.Append(ATCCallsign + "-");
                // The hyphens around the time sit inside the format pattern, and HH is the 24-hour
                // clock. Together these give "CALL-yyyyMMdd-HHmm-DEP-DST".
                mg.Append(DepartureTime.ToString("yyyyMMdd-HHmm-"));
                mg.Append(DepartureAirport.Identifier + "-");
                mg.Append(DestinationAirport.Identifier);

                return mg.ToString();
            }
        }

        /// <summary>
        /// Same layout as MagicStringWithTime without the hour and minute. Two flights with the
        /// same callsign and airports on the same day therefore get the same string.
        /// </summary>
        public string MagicString
        {
            get
            {
                if (ATCCallsign == null ||
                    DepartureAirport == null ||
                    DestinationAirport == null)
                {
                    return "";
                }

                StringBuilder mg = new StringBuilder();
                mg.Append(ATCCallsign + "-");
                mg.Append(DepartureTime.ToString("yyyyMMdd-"));
                mg.Append(DepartureAirport.Identifier + "-");
                mg.Append(DestinationAirport.Identifier);

                return mg.ToString();
            }
        }

        /// <summary>
        /// Unlike the two keys above, this one has no null guard on the airports, so both must be
        /// set before it is read. The layout is ICAO-FLT-DEP-DST-yyyyMMddHHmm, and a null FLTNumber
        /// adds nothing between its hyphens.
        /// </summary>
        public string ExtendedMagicString
        {
            get
            {
                StringBuilder mg = new StringBuilder();
                mg.Append(User.CurrentAccount.ICAO_ID);
                mg.Append("-");
                mg.Append(FLTNumber);
                mg.Append("-");
                mg.Append(DepartureAirport.Identifier);
                mg.Append("-");
                mg.Append(DestinationAirport.Identifier);
                mg.Append("-");
                mg.Append(DepartureTime.ToString("yyyyMMddHHmm"));

                return mg.ToString();
            }
        }


        public bool ShouldRunwayUpdatesBeBlocked { get; set; }

        public bool IsConstructionFromCBFlightInProgress { get; set; }

        /// <summary>
        /// Joins the inputs with no separators: aircraft id and tail, the profile and configuration
        /// names that are present, the airports, the main flight level and route, then each
        /// alternate that is set. The result changes when any of these inputs changes.
        /// </summary>
        public string GenerateGridMoraCompareString()
        {
            StringBuilder mc = new StringBuilder();

            if (Aircraft != null)
            {
                // Profile and configuration names are added only when an aircraft is set, because
                // this block is nested under the Aircraft check.
                mc.Append(Aircraft.GetIdentifier());
                mc.Append(Aircraft.TailNumber);

                if (AircraftState != null)
                {
                    if (AircraftState.CurrentClimbProfile != null)
                        mc.Append(AircraftState.CurrentClimbProfile.Name);
                    if (AircraftState.CurrentCruiseProfile != null)
                        mc.Append(AircraftState.CurrentCruiseProfile.Name);
                    if (AircraftState.CurrentDescendProfile != null)
                        mc.Append(AircraftState.CurrentDescendProfile.Name);
                    if (AircraftState.CurrentConfiguration != null)
                        mc.Append(AircraftState.CurrentConfiguration.Name);
                }
            }

            if (DepartureAirport != null)
            {
                mc.Append(DepartureAirport.Identifier);
            }
            if (DestinationAirport != null)
            {
                mc.Append(DestinationAirport.Identifier);
            }
            // The main flight level is always added, even when no airports or route are set.
            mc.Append(Flightlevel.ToString());

            if (FlightRoute != null)
            {
                mc.Append(this.FlightRoute.ATCRoute);
            }

            // An alternate adds its flight level only when the alternate airport itself is set,
            // and adds its route text only when that route is also set.
            if (ALT1 != null)
            {
                mc.Append(ALT1.Identifier);
                mc.Append(FlightlevelAlt1.ToString());
                if (ALT1Route != null)
                {
                    mc.Append(ALT1Route.ATCRoute);
                }
            }

            if (ALT2 != null)
            {
                mc.Append(ALT2.Identifier);
                mc.Append(FlightlevelAlt2.ToString());
                if (ALT2Route != null)
                {
                    mc.Append(ALT2Route.ATCRoute);
                }
            }

            if (DALT != null)
            {
                mc.Append(DALT.Identifier);
                mc.Append(FlightlevelDAlt.ToString());
                if (DALTRoute != null)
                {
                    mc.Append(DALTRoute.ATCRoute);
                }
            }

            return mc.ToString();
        }

        /// <summary>
        /// Gets the flight level to calculate flight and run time update on for main mission.
        /// (flight level at decision point given, if not flight level is retrieved from <see cref="EFlightSpecification"/>)
        /// </summary>
        /// <returns></returns>
        public int GetFlightlevelAtRCFPoint()
        {
            // Without a route or an RCF waypoint the specification's own flight level is used, and
            // no lookup is made on the route.
            if (FlightRoute == null ||
                String.IsNullOrEmpty(RCFWaypoint))
            {
                return this.Flightlevel; // use flight level of level spec
            }

            return GetFlightlevelAtDesicionPoint(FlightRoute, RCFWaypoint);
        }

        public int GetFlightlevelAtDesicionPoint(EFlightRoute flightRoute, string decisionPoint)
        {
            if (flightRoute == null ||
            String.IsNullOrEmpty(decisionPoint))
            {
                return this.Flightlevel; // use flight level of level spec
            }

            // Default when the decision point is missing from the resolved route: the route's own
            // flight level, not the specification's.
            int decisionPointFlightLevel = flightRoute.FlightLevel;
            if (flightRoute.ResolvedAtcRoute != null &&
                flightRoute.ResolvedAtcRoute.Route != null &&
                flightRoute.ResolvedAtcRoute.Route.Any())
            {
                // Points are scanned in order and the first whose identifier matches exactly
                // (case-sensitive) decides. If that point's FL text is empty, the result is 0.
                foreach (ResolvedATCRoutePoint routePoint in flightRoute.ResolvedAtcRoute.Route)
                {
                    if (routePoint.Identifier == decisionPoint)
                    {
                        return GetFlightlevelFromString(routePoint.FL);
                    }
                }
            }

            return decisionPointFlightLevel;
        }

        /// <summary>
        /// Parses flight level text. "FL350", "F350" and "350" each give 350; null, empty or other
        /// text gives 0. Text such as "FL" or "FLabc" makes Convert.ToInt32 throw a
        /// FormatException, because the prefix branches do not fall back to TryParse.
        /// </summary>
        public static int GetFlightlevelFromString(string flightlevel)
        {
            if (String.IsNullOrEmpty(flightlevel))
            {
                return 0;
            }
            // "FL" must be tested before "F", since every "FL" string also starts with "F" and
            // would otherwise keep the "L".
            if (flightlevel.StartsWith("FL"))
            {
                return Convert.ToInt32(flightlevel.Substring(2));
            }
            else if (flightlevel.StartsWith("F"))
            {
                return Convert.ToInt32(flightlevel.Substring(1));
            }

            //parse made in string
            int asInteger;
            if (Int32.TryParse(flightlevel, out asInteger))
            {
                return asInteger;
            }

            return 0;
        }
        
        /// <summary>
        /// Sets the time of when the uploaded to crew briefing.
        /// </summary>
        public void SetUniqueValuesUploadedToCrewBriefing()
        {
            // Takes a snapshot of the four key values at upload time, for later comparison in
            // UniqueValuesChanged.
            FLTNumberUploadedToCrewBriefing = FLTNumber;
            DepartureTimeUploadedToCrewBriefing = DepartureTime;
            DepartureAirportUploadedToCrewBriefing = DepartureAirport;
            DestinationAirportUploadedToCrewBriefing = DestinationAirport;
        }

        public bool UniqueValuesChanged()
        {
            // Before any snapshot exists the flight number is null, so any check made before the
            // first upload reports a change. This also holds after a snapshot taken while
            // FLTNumber was null.
            if (FLTNumberUploadedToCrewBriefing == null)
            {
                return true;
            }
            if (FLTNumberUploadedToCrewBriefing?.Equals(FLTNumber) == false)
            {
                return true;
            }
            // DateTime.Equals compares ticks only, so a change of DateTimeKind alone is not
            // reported as a change.
            if (DepartureTimeUploadedToCrewBriefing.Equals(DepartureTime) == false)
            {
                return true;
            }
            // When no departure airport was stored, ?. gives null and null == false is false, so
            // no change is reported. When one was stored and the current airport is now null,
            // Equals(null) is false, so a change is reported.
            if (DepartureAirportUploadedToCrewBriefing?.Identifier.Equals(DepartureAirport?.Identifier) == false)
            {
                return true;
            }
            if (DestinationAirportUploadedToCrewBriefing?.Identifier.Equals(DestinationAirport?.Identifier) == false)
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// In the code shown, these four values are set only by
        /// SetUniqueValuesUploadedToCrewBriefing.
        /// </summary>
        public string FLTNumberUploadedToCrewBriefing { get; private set; }
        public DateTime DepartureTimeUploadedToCrewBriefing { get; private set; }
        public IAirport DepartureAirportUploadedToCrewBriefing { get; private set; }
        public IAirport DestinationAirportUploadedToCrewBriefing { get; private set; }

        /// <summary>
        /// Gets or sets the embed URL the customer gets when saving the risk assessment in the <see cref="SelnoTix.Utilities.ASWebServices.ASWebsourceTools"/>.
        /// </summary>
        public string RiskAssessment_Embed_key { get; set; }

        /// <summary>
        /// Gets or sets the token like RA_TAU_YDHV this token will be used to create a DPC.
        /// </summary>
        public string RiskAssessment_Token { get; set; }
    }
}
