/*
 * Supplies a flight's default aircraft configuration from CSV data located for the user's current
 * account, and applies it to the flight specification. LoadDefaultAircraftConfigurations rebuilds
 * the matcher from the adapter on each call. GetDefaultAircraftConfiguration takes the first match
 * and normalises its route text. The GetStandard helpers turn the chosen entry's fields into a
 * cruise profile, masses in the aircraft type's weight unit, a passenger count or a route.
 * Recalculate ties these together: it sets configuration and cruise profile, then cargo or payload
 * by the upload type fixed at construction, then mass limits and route, and reports failed lookups
 * as a message.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ASMediator;
using SelnoTix.Domain.ASLocation.Locator;
using SelnoTix.Domain.ASFlight.Entity.FlightDefaultAircraftConfiguration;
using SelnoTix.Domain.ASLocation;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.ManagerRepository;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.ASFlight.Mediator.Adapters;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASMediator.Managers;
using SelnoTix.Domain.ASFlight.FlightCalculation;
using SelnoTix.Domain.ASFlight.Mediator.Adapters.DefaultAircraftConfiguration;
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.ASFlight.Entity.FlightLoad;

namespace SelnoTix.Domain.ASFlight.Mediator
{
    public class MFlightDefaultAircraftConfigurationManager : MBaseUserManager<string, EDefaultAircraftConfiguration>, IMFlightDefaultAircraftConfigurationManager
    {
        /// <summary>
        /// Fixed at creation; in Recalculate it decides whether standard cargo, payload and
        /// passengers are applied.
        /// </summary>
        private PPSCalcUploadType m_UploadType;
        IDefaultAircraftConfigurationAdapter adapter;

        /// <summary>
        /// Replaced by every LoadDefaultAircraftConfigurations call; the StdMatcher getter builds
        /// it only while it is still null.
        /// </summary>
        EStandardConfigurationMatcher m_StdMatcher;

        /// <summary>
        /// owner is not stored; the adapter is opened once here and kept for the manager's
        /// lifetime.
        /// </summary>
        internal MFlightDefaultAircraftConfigurationManager(IUserSpecificManagersRepository owner, IUser user, PPSCalcUploadType uploadType) : base(user)
        {
            this.adapter = this.getAdapter();
            this.m_UploadType = uploadType;
        }

        /// <summary>
        /// Defaults to PPSCalcUploadType.None, under which Recalculate skips both the cargo and the
        /// payload steps.
        /// </summary>
        public static MFlightDefaultAircraftConfigurationManager CreateManagerInstance(IUserSpecificManagersRepository owner, PPSCalcUploadType uploadType = PPSCalcUploadType.None)
        {
            return new MFlightDefaultAircraftConfigurationManager(owner, owner.User, uploadType);
        }

        /// <summary>
        /// LoadDefaultAircraftConfigurations assigns the field just before reading this, so the
        /// lazy branch only runs when a derived type reads it first.
        /// </summary>
        protected EStandardConfigurationMatcher StdMatcher
        {
            get
            {                
                return m_StdMatcher ?? (m_StdMatcher = new EStandardConfigurationMatcher(adapter.LoadDefaultAircraftConfigurations()));
            }
        }

        /// <summary>
        /// A null spec yields an empty list without touching the adapter. Otherwise a new matcher
        /// is built from the adapter's entries on every call, and the spec is passed on as
        /// EFlightSpecification, or as null if it is another type.
        /// </summary>
        public IEnumerable<IEDefaultAircraftConfiguration> LoadDefaultAircraftConfigurations(IEFlightSpecification flightSpec)
        {
            if (flightSpec == null)
            {
                return new List<IEDefaultAircraftConfiguration>();
            }
            m_StdMatcher = new EStandardConfigurationMatcher(adapter.LoadDefaultAircraftConfigurations());
            
            return StdMatcher.GetMatches(flightSpec as SelnoTix.Domain.ASFlight.FlightSpecification.EFlightSpecification);
        }

        /// <summary>
        /// Takes the first match only, with no fallback to a less specific entry. A non-empty Route
        /// on that entry is rewritten in place through DetectRouteToDestination; for example, "yes"
        /// becomes "Y".
        /// </summary>
        public IEDefaultAircraftConfiguration GetDefaultAircraftConfiguration(IEFlightSpecification iFlightSpec)
        {
            IEDefaultAircraftConfiguration iStandardACConfiguration = null;

            // ACTypeICAO, DepartureAirportIATA, DepartureAirportICAO, DestinationAirportIATA, DestinationAirportICAO
            iStandardACConfiguration = LoadDefaultAircraftConfigurations(iFlightSpec).FirstOrDefault();

            if (iStandardACConfiguration != null && !string.IsNullOrEmpty(iStandardACConfiguration.Route))
            {
                iStandardACConfiguration.Route = DetectRouteToDestination(iStandardACConfiguration.Route);
            }

            return iStandardACConfiguration;
        }

        /// <summary>
        /// Returns null unless the entry has a CruiseProfileId above zero and the spec's aircraft
        /// type is an EAircraftType. With CruiseProfileWithInterpolated set, the profile list
        /// builds an interpolated profile for that id. Otherwise it returns the listed profile with
        /// that Id, or null when none has it. The spec is cast without a check, so an
        /// EFlightSpecification with an Aircraft is expected.
        /// </summary>
        public IEAircraftCruiseProfile GetStandardCruiseProfile(IEFlightSpecification iFlightSpec, IEDefaultAircraftConfiguration iStandardACConfiguration)
        {
            IEAircraftCruiseProfile cruiseProfile = null;

            if (iStandardACConfiguration != null && iStandardACConfiguration.CruiseProfileId > 0)
            {
                EAircraftType aircraftType = (iFlightSpec as EFlightSpecification).Aircraft.Type as EAircraftType;
                if (aircraftType != null)
                {
                    if (iStandardACConfiguration.CruiseProfileWithInterpolated)
                    {                        
                        cruiseProfile = aircraftType.CruiseProfileList.CreateInterpolatedProfile(iStandardACConfiguration.CruiseProfileId);
                    }
                    else
                    {
                        cruiseProfile = aircraftType.CruiseProfileList.FirstOrDefault((a) => a.Id == iStandardACConfiguration.CruiseProfileId);
                    }
                }
            }

            return cruiseProfile;
        }

        public ASMass GetStandardCargo(IEFlightSpecification iFlightSpec, IEDefaultAircraftConfiguration iStandardACConfiguration)
        {
            EFlightSpecification flightSpecification = iFlightSpec as EFlightSpecification;

            ASMass standardCargo = null;
            // StandardCargo is nullable, and zero passes the >= 0 test: an entry of 0 gives a zero
            // mass, while a missing or negative value gives null. The number is read in the
            // aircraft type's weight unit.
            if (iStandardACConfiguration != null && iStandardACConfiguration.StandardCargo != null && iStandardACConfiguration.StandardCargo >= 0)
            {
                standardCargo = ASMass.Create((double)iStandardACConfiguration.StandardCargo, flightSpecification.Aircraft.Type.WeightUnit);
            }

            return standardCargo;
        }

        public ASMass GetStandardPayload(IEFlightSpecification iFlightSpec, IEDefaultAircraftConfiguration iStandardACConfiguration)
        {
            EFlightSpecification flightSpecification = iFlightSpec as EFlightSpecification;

            ASMass standardPayload = null;
            // Same rule as cargo: null or negative gives null, and zero or more gives a mass in
            // the aircraft type's weight unit.
            if (iStandardACConfiguration != null && iStandardACConfiguration.StandardPayload != null && iStandardACConfiguration.StandardPayload >= 0)
            {
                standardPayload = ASMass.Create((double)iStandardACConfiguration.StandardPayload, flightSpecification.Aircraft.Type.WeightUnit);
            }
            return standardPayload;
        }

        public int GetStandardPax(IEDefaultAircraftConfiguration iStandardACConfiguration)
        {
            int standardPax = 0;

            // Zero, negative or no entry all give 0, which Recalculate treats as no passengers to
            // seat.
            if (iStandardACConfiguration != null && iStandardACConfiguration.StandardPax > 0)
            {
                standardPax = iStandardACConfiguration.StandardPax;
            }

            return standardPax;
        }

        public ASMass GetStandardMTOM(IEFlightSpecification iFlightSpec, IEDefaultAircraftConfiguration iStandardACConfiguration)
        {
            EFlightSpecification flightSpecification = iFlightSpec as EFlightSpecification;

            ASMass takeOffMass = null;

            // Clears the spec's take-off limit before computing, so calling this alone drops any
            // earlier limit; Recalculate writes the returned value back right after.
            flightSpecification.TakeOffMassLimitACConfig = null;

            if (iStandardACConfiguration != null && flightSpecification.Aircraft != null && flightSpecification.Aircraft.Type != null)
            {
                // Only a positive MTOM yields a mass; zero or less leaves the limit null.
                if (iStandardACConfiguration.MTOM > 0)
                {
                    takeOffMass = ASMass.Create(iStandardACConfiguration.MTOM, flightSpecification.Aircraft.Type.WeightUnit);
                }
            }

            return takeOffMass;
        }

        public ASMass GetStandardMLM(IEFlightSpecification iFlightSpec, IEDefaultAircraftConfiguration iStandardACConfiguration)
        {
            EFlightSpecification flightSpecification = iFlightSpec as EFlightSpecification;

            ASMass landingMass = null;

            // Clears the landing limit, as GetStandardMTOM does for take-off.
            flightSpecification.LandingMassLimitACConfig = null;

            if (iStandardACConfiguration != null && flightSpecification.Aircraft != null && flightSpecification.Aircraft.Type != null)
            {
                // Only a positive MLM yields a mass; otherwise the result is null.
                if (iStandardACConfiguration.MLM > 0)
                {
                    landingMass = ASMass.Create(iStandardACConfiguration.MLM, flightSpecification.Aircraft.Type.WeightUnit);
                }
            }

            return landingMass;
        }

        public string GetStandardRouteToDestination(IEFlightSpecification iFlightSpec, IEDefaultAircraftConfiguration iStandardACConfiguration)
        {
            string standardRouteToDestination = null;
            EFlightSpecification flightSpecification = iFlightSpec as EFlightSpecification;
            // The entry's route is offered only when the spec has no FlightRoute of its own;
            // otherwise null is returned, and Recalculate stores that null.
            if (iStandardACConfiguration != null && !string.IsNullOrEmpty(iStandardACConfiguration.Route) && flightSpecification.FlightRoute == null)
            {
                standardRouteToDestination = iStandardACConfiguration.Route;
            }

            return standardRouteToDestination;
        }

        #region IMFlightDefaultAircraftConfigurationManager Members


        public PPSCalcUploadType UploadType
        {
            get
            {
                return this.m_UploadType;
            }
        }

        /// <summary>
        /// Returns null on success, or a message naming the lookups that failed; when both fail,
        /// the two texts are joined as "first - second". Nothing on the spec changes when no entry
        /// matches.
        /// </summary>
        public string Recalculate(IEFlightSpecification iFlightSpec)
        {
            // This gets the first default aircraftconfiguration from the CSV file whose acType,
            //  departure airport and destination airport match the respective values from
            //  the flight specification. If any or all of those three attributes are not specified
            //  in the CSV entry, then the match occurs on only those available. If more than one match
            //  is found, then we take the first from the list.
            // The current implementation does not recursively try to match the flight spec
            //  to a _less specific_ default aircraft configuration.
            string errMsg = null;

            EFlightSpecification flightSpecification = iFlightSpec as EFlightSpecification;
            IEDefaultAircraftConfiguration standardAcConfig = this.GetDefaultAircraftConfiguration(flightSpecification);
            if (standardAcConfig != null)
            {
                // An id of 0 means the entry sets no configuration.
                if (standardAcConfig.AircraftConfigurationId != 0)
                {
                    EAircraftType acType = flightSpecification.Aircraft.Type as EAircraftType;
                    if (acType != null)
                    {
                        EAircraftStructureProfile acProfile = acType.ConfigurationList.FirstOrDefault((a) => a.Id == standardAcConfig.AircraftConfigurationId);
                        // Reference comparison: nothing changes when this object is already
                        // current. A profile id not found on the aircraft raises the error only if
                        // a configuration is currently set; if current and found are both null, no
                        // message is produced.
                        if (!object.ReferenceEquals(flightSpecification.AircraftState.CurrentConfiguration, acProfile))
                        {
                            if (acProfile == null)
                            {
                                errMsg = "Default aircraft configuration not available on selected aircraft";
                            }
                            else
                            {
                                flightSpecification.AircraftState.CurrentConfiguration = acProfile;
                            }
                        }
                    }
                }

                // Same pattern as the configuration: a cruise profile id that cannot be resolved
                // on this aircraft adds to the message and leaves the state unchanged.
                if (standardAcConfig.CruiseProfileId > 0)
                {
                    IEAircraftCruiseProfile cruiseProfile = this.GetStandardCruiseProfile(flightSpecification, standardAcConfig);
                    if (!object.ReferenceEquals(flightSpecification.AircraftState.CurrentCruiseProfile, cruiseProfile))
                    {
                        if (cruiseProfile == null)
                        {
                            string preErrmsg = "Default aircraft cruise profile not available on selected aircraft";
                            if (errMsg != null)
                            {
                                preErrmsg = string.Format("{0} - {1}", errMsg, preErrmsg);
                            }
                            errMsg = preErrmsg;
                        }
                        else
                        {
                            (flightSpecification.AircraftState as EAircraftState).CurrentCruiseProfile = cruiseProfile;
                        }
                    }
                }

                // Measured before any change, so under AutoDispatch standard cargo is applied only
                // when the compartments hold no cargo yet, compared with zero pounds.
                ASMass totalCargoWeight  = flightSpecification.AircraftState.Structure.CargoCompartmentList.TotalCargoWeight();
                ASMass totalLuggageWeight = flightSpecification.AircraftState.Structure.CargoCompartmentList.TotalCargoLuggageWeight();

                // WebDispatch always applies standard cargo, AutoDispatch only onto empty cargo,
                // and None never.
                if (this.UploadType == PPSCalcUploadType.WebDispatch
                    || (this.UploadType == PPSCalcUploadType.AutoDispatch && totalCargoWeight == ASMass.Create<Pound>(0)))
                {
                    ASMass standardCargo = this.GetStandardCargo(flightSpecification, standardAcConfig);
                    if (standardCargo != (ASMass)null)
                    {
                        // The load type switches to cargo only when the entry supplies a cargo
                        // value.
                        flightSpecification.SelectedLoadType = new ECargoType();
                        flightSpecification.AircraftState.Structure.CargoCompartmentList.SetWeight(standardCargo, ASInterfaces.EntityInterfaces.CargoType.Cargo);
                    }
                }


                // Runs after the cargo step, so under WebDispatch an entry with both values ends
                // with its cargo removed again below and the payload set.
                if (this.UploadType == PPSCalcUploadType.WebDispatch
                    || (this.UploadType == PPSCalcUploadType.AutoDispatch && flightSpecification.PayLoad == ASMass.Create<Pound>(0)))
                {
                    ASMass standardPayload = GetStandardPayload(flightSpecification, standardAcConfig);
                    if (standardPayload != (ASMass)null)
                    {
                        if (flightSpecification.AircraftState != null && flightSpecification.AircraftState.Structure != null && flightSpecification.AircraftState.Structure.CargoCompartmentList != null)
                        {
                            flightSpecification.AircraftState.Structure.PaxCompartmentList.StandardLuggageEnabled = false; // if not enebled, luggage weiht not added to pax Weight
                            // Passengers, cargo and luggage are all cleared before the payload
                            // figure is stored as the load.
                            flightSpecification.AircraftState.Structure.PaxCompartmentList.EmptyPaxCompartments();
                            flightSpecification.AircraftState.Structure.CargoCompartmentList.RemoveAllCargo();
                            flightSpecification.AircraftState.Structure.CargoCompartmentList.RemoveAllLuggage();
                        }
                        flightSpecification.SelectedLoadType = new EPayloadType();
                        flightSpecification.PayLoad = standardPayload;
                    }
                    else if (this.UploadType == PPSCalcUploadType.WebDispatch)
                    {
                        // The passenger fallback applies only under WebDispatch when the entry has
                        // no payload; the count is seated as adults.
                        int standardPax = GetStandardPax(standardAcConfig);
                        if (standardPax > 0)
                        {
                            flightSpecification.AircraftState.Structure.PaxCompartmentList.SetPax(standardPax, ASInterfaces.EntityInterfaces.PaxTypes.Adult, true);
                        }
                    }
                }

                // Assigned on every matched entry, so a missing MTOM, MLM or route clears the
                // spec's earlier value.
                flightSpecification.TakeOffMassLimitACConfig = GetStandardMTOM(flightSpecification, standardAcConfig);
                flightSpecification.LandingMassLimitACConfig = GetStandardMLM(flightSpecification, standardAcConfig);
                flightSpecification.RouteToDestination = GetStandardRouteToDestination(flightSpecification, standardAcConfig);
            }

            return errMsg;
        }

        #endregion

        /// <summary>
        /// Resolves the current account's default configuration directory and opens the CSV adapter
        /// there; called once per manager.
        /// </summary>
        private IDefaultAircraftConfigurationAdapter getAdapter()
        {
            IDefaultAircraftConfigurationAdapter adapter = null;
            MLocator locator = new MFlightDefaultAircraftConfigurationLocator();
            MDirectoryAddress address = (MDirectoryAddress)locator.ResolveLocation(MFlightDefaultAircraftConfigurationDefaultLocation.Create(User.CurrentAccount));
            adapter = new MDefaultAircraftConfigurationCSVAdapter(address.Path, this.User);
            return adapter;
        }

        /// <summary>
        /// Maps the CSV route column: "Y", "YES" or "ROUTE" in any case become "Y", other non-empty
        /// text is kept as written, and null or empty gives null. For example, "Route" returns "Y",
        /// and "ABC DCT XYZ" is returned unchanged.
        /// </summary>
        private string DetectRouteToDestination(string routeToDestinationFromCSV)
        {
            string routeToDestination = null;
            if (!string.IsNullOrEmpty(routeToDestinationFromCSV))
            {
                string tmp = routeToDestinationFromCSV.ToUpper();
                if (tmp.ToUpper().Equals("Y") || (tmp.ToUpper().Equals("YES")) || (tmp.ToUpper().Equals("ROUTE")))
                {
                    routeToDestination = "Y";
                }
                else if (tmp.Length > 0)
                {
                    routeToDestination = routeToDestinationFromCSV;
                }
            }

            return routeToDestination;
        }
    }
}
