/*
 * Builds the ICAO Item 18 "other information" text of an ATC flight plan for a flight
 * specification, and picks ATC remarks and the type of flight from account-specific CSV data. The
 * constructor finds the CSV directory for the user's current account and keeps an adapter to it.
 * GetATCRemarks reads all rows through that adapter, filters them with a matcher, rejects bad
 * characters and prefers rows marked ONLY; GetATCTypeOfFlight and CreateCombinedATCRemarks build
 * on its result. CreateCombinedATCRemarks and the Append methods edit the Item 18 object held by
 * the specification in place, each first removing the fields it owns so a repeated call replaces
 * them instead of duplicating them.
 */
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.Airport;
using SelnoTix.Domain.ASFlight.Entity.FlightATCRemarks;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.Mediator.Adapters.ATCRemarks;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.ManagerRepository;
using SelnoTix.Domain.ASLocation;
using SelnoTix.Domain.ASLocation.Locator;
using SelnoTix.Domain.ASMediator;
using SelnoTix.Domain.ASMediator.Managers;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.ASRoute.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASUnits.ASMass;
using ConfigurationUtilities;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;

namespace SelnoTix.Domain.ASFlight.Mediator
{
    /// <summary>
    /// Derives from the generic user manager, but works only through its own CSV adapter; the
    /// repository hooks of the base class are overridden to throw.
    /// </summary>
    public class MATCRemarksManager : MBaseUserManager<string, EATCRemarks>, global::ASInterfaces.ManagerInterfaces.IMATCRemarksManager
    {
        /// <summary>
        /// Created once in the constructor, so the data location is fixed to the account current at
        /// that time.
        /// </summary>
        private IMATCRemarksAdapter adapter;
        /// <summary>
        /// Replaced on every GetATCRemarks call with a matcher over freshly read rows, so it only
        /// ever holds the most recent call's data.
        /// </summary>
        private EATCRemarksMatcher stdMatcher;
        private IAirportManager airportManagerInstance;

        internal MATCRemarksManager(IUserSpecificManagersRepository owner, global::ASInterfaces.UserInterfaces.IUser user)
            : base(user)
        {
            // getAdapter reads this.User, which the base constructor has already set.
            adapter = getAdapter();
            airportManagerInstance = AirportManager.GetInstance(DateTime.UtcNow, user);
        }

        /// <summary>
        /// The owner repository supplies both itself and its user, so the manager is always bound
        /// to that repository's user.
        /// </summary>
        public static MATCRemarksManager CreateManagerInstance(IUserSpecificManagersRepository owner)
        {
            return new MATCRemarksManager(owner, owner.User);
        }

        public IEnumerable<IEATCRemarks> GetATCRemarks(IEFlightSpecification iFlightSpec)
        {
            // All rows are read again from the adapter on each call, so edits to the CSV show up
            // without recreating the manager.
            stdMatcher = new EATCRemarksMatcher(adapter.GetATCRemarks());
            var eATCRemarksMatchingRemark = stdMatcher.GetATCRemarks(iFlightSpec as EFlightSpecification);

            //Verify that remarks is valid
            string errorResult = ValidateRemarks(eATCRemarksMatchingRemark);
            // Validation is all-or-nothing: one bad row makes the whole lookup fail, and the
            // message names only the first offending remark.
            if (!string.IsNullOrEmpty(errorResult))
            {
                throw new InvalidDataException(errorResult);
            }

            //Check if Atc remarks has "ONLY remark" so we know that it should only been used when generating Atc log
            var ATCRemarksWithOnly = eATCRemarksMatchingRemark.Where(x => x.Only.ToUpper().Equals("ONLY"));
            if (ATCRemarksWithOnly.Any())
            {
                return ATCRemarksWithOnly;
            }

            return eATCRemarksMatchingRemark;
        }

        /// <summary>
        /// Returns null when every remark is empty or made only of letters, digits, slash, space
        /// and plus; e.g. "PERMIT 123" passes and "PERMIT-123" fails on the hyphen. An empty
        /// sequence also gives null.
        /// </summary>
        private string ValidateRemarks(IEnumerable<IEATCRemarks> remarks)
        {
            Regex regex = new Regex(@"^[a-zA-Z0-9\/ +]+$");
            foreach (var atcRemark in remarks)
            {
                if (!string.IsNullOrEmpty(atcRemark.ATCRemark) && !regex.IsMatch(atcRemark.ATCRemark))
                {
                    return String.Format("One or more invalid characters found. (Please ensure NOT to have / or - when entering permit number under remarks, but use empty space instead): {0}", atcRemark.ATCRemark);
                }
            }
            return null;
        }

        /// <summary>
        /// Starts from the type already on the specification and only replaces it when a matched
        /// remark names a known type; exceptions from GetATCRemarks, such as invalid characters,
        /// reach the caller.
        /// </summary>
        public IEATCTypeOfFlight GetATCTypeOfFlight(IEFlightSpecification iFlightSpec)
        {
            IEATCTypeOfFlight typeOfFlight = iFlightSpec.ATCTypeOfFlight;
            var remarks = GetATCRemarks(iFlightSpec);
            if (remarks != null && remarks.Any())
            {
                string typeOfFlightStringValue = remarks.First().TypeOfFlight;
                if (string.IsNullOrEmpty(typeOfFlightStringValue))
                {
                    // Takes the first non-empty TypeOfFlight in remark order, e.g. values "", "X"
                    // give "X".
                    foreach (var remark in remarks)
                    {
                        typeOfFlightStringValue = remark.TypeOfFlight;
                        if (!string.IsNullOrEmpty(typeOfFlightStringValue)) { break; };
                    }
                }

                if (!string.IsNullOrEmpty(typeOfFlightStringValue))
                {
                    // Compared by exact, case-sensitive equality with ShortDescription; an unknown
                    // value keeps the type from the specification.
                    var newTypeOfFlight = EATCTypeOfFlight.GetAllTypes().FirstOrDefault(t => t.ShortDescription == typeOfFlightStringValue);
                    if (newTypeOfFlight != null)
                    {
                        typeOfFlight = newTypeOfFlight;
                    }
                }
            }

            return typeOfFlight;
        }

        /// <summary>
        /// Returns null when the argument is not an EFlightSpecification; otherwise returns the
        /// specification's own Item 18 object after rebuilding its remark data.
        /// </summary>
        public IEFlightATCItem18 CreateCombinedATCRemarks(IEFlightSpecification iFlightSpec)
        {

            var flightSpecification = iFlightSpec as EFlightSpecification;
            IEFlightATCItem18 combinedATCRemarks = null;

            if (flightSpecification == null)
                return combinedATCRemarks;

            combinedATCRemarks = flightSpecification.ATCOtherInfoItem18;
            // Clears the RMK field first so remarks from earlier calls don't pile up.
            combinedATCRemarks.RemoveField(Item18Fields.RMK);
            // Aircraft other info and the CSV remarks are both added only when the aircraft
            // carries ATC other-info data; without it, CSV remarks are not refreshed here.
            if (flightSpecification.AircraftState != null &&
                flightSpecification.AircraftState.Aircraft != null &&
                (flightSpecification.AircraftState.Aircraft as EAircraft).ATCInfo != null &&
                (flightSpecification.AircraftState.Aircraft as EAircraft).ATCInfo.OtherInfo != null)
            {
                foreach (var otherInfo in (flightSpecification.AircraftState.Aircraft as EAircraft).ATCInfo.OtherInfo)
                {
                    if (otherInfo != null && !string.IsNullOrWhiteSpace(otherInfo.Information))
                    {
                        combinedATCRemarks.Append(otherInfo.Information);
                    }
                }

                IEnumerable<IEATCRemarks> remarks = new List<IEATCRemarks>();
                // Any failure, including the invalid-character exception, is logged as a warning
                // and the empty list is kept, so RefreshCsvRemarks still runs with no remarks.
                try
                {
                    remarks = GetATCRemarks(flightSpecification);
                }
                catch (Exception e)
                {
                    ASLogManager.Instance.GetLogger(typeof(MATCRemarksManager)).Warning("Exception while loading ATC remarks", e);
                }
                combinedATCRemarks.RefreshCsvRemarks(remarks);
            }

            // Get remarks from aircraft configuration
            if (flightSpecification.AircraftState != null
                && flightSpecification.AircraftState.CurrentConfiguration != null
                && !string.IsNullOrWhiteSpace(flightSpecification.AircraftState.CurrentConfiguration.Remark18))
            {
                string configRemarks = flightSpecification.AircraftState.CurrentConfiguration.Remark18.Trim();
                combinedATCRemarks.Append(configRemarks);
            }

            // Date of flight
            string remark = string.Format(" DOF/{0}", flightSpecification.DepartureTime.ToString("yyMMdd"));
            combinedATCRemarks.Append(remark, true);

            // The departure and destination strings are added only when the specification says the
            // ZZZZ designator is used for that airport.
            if (flightSpecification.ShouldZZZZBeUsedAsDepartureAirportDesignator)
            {
                combinedATCRemarks.Append(flightSpecification.ATCItem18DepString);
            }

            if (flightSpecification.ShouldZZZZBeUsedAsDestinationAirportDesignator)
            {
                combinedATCRemarks.Append(flightSpecification.ATCItem18DestString);
            }

            // Add Takeoff Alternate
            if (flightSpecification.DALT != null)
            {
                string dalt = string.Format(" TALT/{0}", flightSpecification.DALT.Identifier);
                combinedATCRemarks.Append(dalt, true);
            }
            else
            {
                combinedATCRemarks.RemoveRMKData("TALT");
                combinedATCRemarks.RemoveField(Item18Fields.TALT);
            }

            // Alternate aerodromes
            List<string> distinctAlternateAirports = new List<string>();
            if (flightSpecification.ExOPSAirportList != null)
            {
                foreach (IAirport airport in flightSpecification.ExOPSAirportList)
                {
                    string airportICAO = airport.Identifier;
                    if (!distinctAlternateAirports.Contains(airportICAO))
                    {
                        distinctAlternateAirports.Add(airportICAO);
                    }
                }
            }

            if (flightSpecification.IsERAFlight)
            {
                string eraAirport = flightSpecification.ERAAirport?.Identifier;
                // The ERA airport is added only for ERA flights with a non-empty identifier.
                if (!string.IsNullOrEmpty(eraAirport)
                    && !distinctAlternateAirports.Contains(eraAirport))
                {
                    distinctAlternateAirports.Add(eraAirport);
                }
            }

            if (distinctAlternateAirports.Count > 0)
            {
                StringBuilder alternateAerodromesBuilder = new StringBuilder();
                foreach (string airportICAO in distinctAlternateAirports)
                {
                    alternateAerodromesBuilder.AppendFormat("{0} ", airportICAO);
                }

                // The RALT/ prefix is added only when at least one identifier has visible text;
                // the string is appended either way.
                if (alternateAerodromesBuilder.ToString().Trim() != "")
                {
                    alternateAerodromesBuilder.Insert(0, "RALT/");
                }
                combinedATCRemarks.Append(alternateAerodromesBuilder.ToString(), true);
            }

            // Taxi time is added only when the feature is on, a taxi specification exists, the
            // flight has not been uploaded to Crewbriefing and TimeOut is positive.
            if (flightSpecification.TaxiSpecification != null &&
                ConfigurationHelper.GetConfiguration(flightSpecification.User).Features.ShouldIncludeTaxiInAtcFplBool &&
                !flightSpecification.WasUploadedToCrewbriefing &&
                flightSpecification.TaxiSpecification.TimeOut > 0)
            {
                // Removes any earlier TAXI entry, then writes the timeout padded to four digits,
                // e.g. 15 gives "TAXI:0015".
                combinedATCRemarks.RemoveRMKData("TAXI");
                combinedATCRemarks.Append($"TAXI:{flightSpecification.TaxiSpecification.TimeOut.ToString("D4")}");
            }

            return combinedATCRemarks;
        }

        /// <summary>
        /// Nothing changes when the argument is not an EFlightSpecification or has no route, so
        /// existing STAY entries stay in place in that case.
        /// </summary>
        public void AppendSTAYINFO(IEFlightSpecification iFlightSpec)
        {
            var flightSpec = iFlightSpec as EFlightSpecification;
            if (flightSpec != null && flightSpec.FlightRoute != null)
            {
                // Remove all current STAY entries
                flightSpec.ATCOtherInfoItem18.RemoveField(Item18Fields.RMK_Staying, false);
                flightSpec.ATCOtherInfoItem18.RemoveField(Item18Fields.STAYINFO1, false);
                flightSpec.ATCOtherInfoItem18.RemoveField(Item18Fields.STAYINFO2, false);
                flightSpec.ATCOtherInfoItem18.RemoveField(Item18Fields.STAYINFO3, false);
                flightSpec.ATCOtherInfoItem18.RemoveField(Item18Fields.STAYINFO4, false);
                flightSpec.ATCOtherInfoItem18.RemoveField(Item18Fields.STAYINFO5, false);
                flightSpec.ATCOtherInfoItem18.RemoveField(Item18Fields.STAYINFO6, false);
                flightSpec.ATCOtherInfoItem18.RemoveField(Item18Fields.STAYINFO7, false);
                flightSpec.ATCOtherInfoItem18.RemoveField(Item18Fields.STAYINFO8, false);

                if (flightSpec.FlightRoute.ATCStayItems != null)
                {
                    foreach (EStay stay in flightSpec.FlightRoute.ATCStayItems)
                    {
                        string fullCode = stay.GetFullSTAYItem18Code();
                        // Stays that yield a blank code are skipped.
                        if (!string.IsNullOrWhiteSpace(fullCode))
                        {
                            flightSpec.ATCOtherInfoItem18.Append(fullCode, true, true);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Returns false only when either argument is of the wrong concrete type; in that case Item
        /// 18 is left untouched.
        /// </summary>
        public bool AppendEETFIR(IEFlightSpecification iFlightSpec, IFlightLog iFlightLog)
        {
            bool appendSuccessfull = true;
            var flightSpec = iFlightSpec as EFlightSpecification;
            var flightLog = iFlightLog as EFlightLog;
            if (flightSpec != null && flightLog != null)
            {
                if ((flightSpec.IncludeEETInATCRemarks && flightSpec.FlightRoute != null))
                {
                    // EET text is removed when the log has none, when EET is switched off for the
                    // specification, or when there is no route.
                    if (string.IsNullOrEmpty(flightLog.EETFIR))
                    {
                        flightSpec.ATCOtherInfoItem18.RemoveField(Item18Fields.EET);
                    }
                    else
                    {
                        flightSpec.ATCOtherInfoItem18.Append(flightLog.EETFIR, true, true);
                    }
                }
                else
                {
                    flightSpec.ATCOtherInfoItem18.RemoveField(Item18Fields.EET);
                }
            }
            else
            {
                appendSuccessfull = false;
            }
            return appendSuccessfull;
        }

        /// <summary>
        /// RIF is always removed first; a reclearance flight takes precedence over the reduced
        /// contingency fuel case, and if neither applies no RIF is written.
        /// </summary>
        public void AppendRIF(IEFlightSpecification iFlightSpec)
        {
            var flightSpec = iFlightSpec as EFlightSpecification;
            if (flightSpec == null)
                return;

            flightSpec.ATCOtherInfoItem18.RemoveField(Item18Fields.RIF);

            if (flightSpec.IsReclearenceFlight && flightSpec.FlightRoute != null)
            {
                string rifRoute = ExtractRoute(flightSpec.FlightRoute.ATCRoute, flightSpec.DestinationAirport.Identifier);
                flightSpec.ATCOtherInfoItem18.Append($"RIF/{rifRoute}", true);
            }
            else if (ConfigurationHelper.GetConfiguration(flightSpec.User).Features.ShouldIncludeRifInAtcFplBool && flightSpec.IsReducedContingencyFuel && flightSpec.RCFRoute != null &&
                !string.IsNullOrEmpty(((EFlightRoute)flightSpec.RCFRoute).ATCRoute) &&
                !string.IsNullOrEmpty(flightSpec.RCFWaypoint))
            {
                string rifRoute = ExtractRoute(((EFlightRoute)flightSpec.RCFRoute).ATCRoute, flightSpec.RCFAirport.Identifier);
                flightSpec.ATCOtherInfoItem18.Append($"RIF/{flightSpec.RCFWaypoint} {rifRoute}", true);
            }
        }

        /// <summary>
        /// Ensures the route ends at the destination, e.g. route "A1 B2" with destination "DEST"
        /// gives "A1 B2", the DCT string, then "DEST". The destination test is a case-sensitive
        /// substring search, while the DCT test compares the upper-cased route.
        /// </summary>
        private static string ExtractRoute(string route, string destinationAirportICAOCode)
        {
            string result = route.Trim();
            if (!result.Contains(destinationAirportICAOCode))
            {
                if (!result.ToUpperInvariant().EndsWith(EFlightRoute.DCTString))
                {
                    result += " " + EFlightRoute.DCTString;
                }

                result += " " + destinationAirportICAOCode;
            }
            return result;
        }

        /// <summary>
        /// Recomputes the takeoff-mass text first so the checks below use the current flight log.
        /// </summary>
        public void AppendTOW(IEFlightSpecification iFlightSpec, IFlightLog iFlightLog)
        {
            var flightSpec = iFlightSpec as EFlightSpecification;
            if (flightSpec == null)
                return;

            var flightLog = iFlightLog as EFlightLog;
            if (flightLog == null)
                return;

            UpdateFlightSpecATCItem18AircraftTakeoffMass(flightSpec, flightLog);

            // ATCItem18AircraftTakeoffMass was just recomputed; when TOW is disabled, or the
            // calculated mass is already present, nothing is changed.
            if (!ConfigurationHelper.GetConfiguration(flightSpec.User).Features.ShouldIncludeTOWInAtcFplBool)
                return;

            // When the computed text already appears in Item 18 nothing is rewritten; an empty
            // value never matches here, so the placeholder branch can still run.
            if (!string.IsNullOrEmpty(flightSpec.ATCItem18AircraftTakeoffMass) &&
                flightSpec.ATCOtherInfoItem18.ToString().Contains(flightSpec.ATCItem18AircraftTakeoffMass))
                return;

            // The lock is lifted only for this edit and set back afterwards, so a locked Item 18
            // can still receive the TOW value.
            bool isLockedForUpdates = flightSpec.ATCOtherInfoItem18.IsLockedForUpdates;
            flightSpec.ATCOtherInfoItem18.IsLockedForUpdates = false;

            flightSpec.ATCOtherInfoItem18.RemoveRMKData("TOW");

            // G.E Data is ready, include the calculated TOW
            if (flightLog.IsTakeoffStateDefined)
            {
                // Uses the value just computed by UpdateFlightSpecATCItem18AircraftTakeoffMass.
                flightSpec.ATCOtherInfoItem18.Append(flightSpec.ATCItem18AircraftTakeoffMass);
            }
            // G.E data is not yet available, but the TOW is required
            else
            {
                // The placeholder marks where the TOW value belongs until takeoff data exists.
                flightSpec.ATCOtherInfoItem18.Append("%TOW_PLACEHOLDER%", true, true);
            }

            // Reinstate locked for updates flag
            flightSpec.ATCOtherInfoItem18.IsLockedForUpdates = isLockedForUpdates;
        }

        /// <summary>
        /// Sets ATCItem18AircraftTakeoffMass to empty when the feature is off or takeoff data is
        /// missing, otherwise to "TOW:" plus the mass in whole kilograms.
        /// </summary>
        public void UpdateFlightSpecATCItem18AircraftTakeoffMass(EFlightSpecification flightSpec, EFlightLog flightLog)
        {
            if (flightSpec == null)
                return;

            if (flightLog == null)
                return;

            if (ConfigurationHelper.GetConfiguration(flightSpec.User).Features.ShouldIncludeTOWInAtcFplBool)
            {
                // G.E Data is ready, include the calculated TOW
                if (flightLog.IsTakeoffStateDefined)
                {
                    ASMass calcTowMass = ASMass.Create();
                    // Load type 1 uses the log's takeoff mass alone; any other type adds the
                    // calculated payload to it.
                    if (flightSpec.SelectedLoadType.TypeId == 1)
                    {
                        calcTowMass = flightLog.AircraftTakeoffMass;
                    }
                    else
                    {
                        calcTowMass = flightLog.AircraftTakeoffMass + flightLog.CalculatedPayload;
                    }
                    // Math.Round with no mode rounds halves to even, e.g. 41234.6 kg gives
                    // "TOW:41235" and 41234.5 kg gives "TOW:41234".
                    flightSpec.ATCItem18AircraftTakeoffMass = string.Format("TOW:{0}", Math.Round(calcTowMass.In<Kilogram>(), 0));
                }
                else
                {
                    flightSpec.ATCItem18AircraftTakeoffMass = "";
                }
            }
            else
            {
                flightSpec.ATCItem18AircraftTakeoffMass = "";
            }
        }

        private IMATCRemarksAdapter getAdapter()
        {
            var mATCRemarksLocator = new MATCRemarksLocator();

            // The resolved location must be an MDirectoryAddress; any other type throws
            // InvalidCastException, which would stop construction.
            MDirectoryAddress adrs = (MDirectoryAddress)mATCRemarksLocator.ResolveLocation(MATCRemarksDefaultLocation.Create(this.User.CurrentAccount));

            return new MATCRemarksCSVAdapter(adrs.Path, base.User);
        }

        /// <summary>
        /// The base class's repository, adapter factory and locator are not used by this manager,
        /// so each hook throws NotSupportedException if the base class calls it.
        /// </summary>
        protected override MGenericCompositeRepository<string, EATCRemarks> GetCompositeRepoType()
        {
            throw new NotSupportedException();
        }

        protected override MGenericRepository<string, EATCRemarks> instantiateRepository(IMGenericAdapter<string, EATCRemarks> adapter)
        {
            throw new NotSupportedException();
        }

        protected override IMAdapterFactory<string, EATCRemarks> getAdapterFacotry()
        {
            throw new NotSupportedException();
        }

        protected override IMLocator GetLocator()
        {
            throw new NotSupportedException();
        }
    }
}
