/*
 * Holds the routing, flight-level, metadata and fuel properties of a flight specification. Setters
 * that store state mostly do it inside an ASPropertyAutoTransaction, tagged with a change group
 * such as Route, MetaData or AircraftData, and call Commit only after their checks pass. Assigning
 * the ALT1, ALT2 or DALT route binds that route to this flight's m_subject controller and raises
 * the matching ShouldFlightlevel...ChangeDueToRouteChange flag. Flight levels are changed through
 * the public SetFlightLevel* methods. These record the level's source, push the level to the
 * matching route where one is kept, and then call a private setter that checks even/odd rules and
 * the aircraft's maximum flight level. Fuel values are read from AircraftState's fuel tank list,
 * from FuelPolicy and from the aircraft type, falling back to zero masses.
 */
namespace SelnoTix.Domain.ASFlight.FlightSpecification
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Linq;
    using System.Runtime.CompilerServices;
    using SelnoTix.Domain.Airport;
    using SelnoTix.Domain.ASFlight.Entity;
    using SelnoTix.Domain.ASFlight.Entity.FlightSpecification;
    using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
    using SelnoTix.Domain.ASInterfaces.Enums;
    using SelnoTix.Domain.ASLocation;
    using SelnoTix.Domain.ASRoute;
    using SelnoTix.Domain.ASRoute.Route_entities;
    using SelnoTix.NavigationDatabase.Entity;
    using SelnoTix.NavigationDatabase.Interfaces;
    using SelnoTix.Utilities.ASDesignPatterns.TransactionControl;
    using SelnoTix.Utility.ASUnits;
    using SelnoTix.Utility.ASUnits.ASMass;
    using SelnoTix.Utility.ASUnits.Length;
    using SelnoTix.Utility.ASUnits.Pressure;
    using SelnoTix.Utility.ASUnits.Temperature;
    using SelnoTix.Utility.ASUnits.Time;
    using TelemetryController;

    public partial class EFlightSpecification : IEFlightSpecification,
                                                INotifyPropertyTransactionEnabledObject,
                                                ITransactionEnabledObject,
                                                INotifyPropertyChanged,
                                                IDataErrorInfo,
                                                IEquatable<EFlightSpecification>,
                                                Identifiable<Guid>
    {
        /// <summary>
        /// The setter casts to the concrete ESIDSTARCalculationSpecification, so any other
        /// IESIDSTARCalculationSpecification implementation is stored as null. Commit is reached
        /// only for a non-null result, and that result is given m_subject so its own edits join
        /// this flight's transactions.
        /// </summary>
        public IESIDSTARCalculationSpecification SIDSTARCalculationOptions
        {
            get
            {
                return m_SIDSTARCalculationOptions;
            }

            set
            {
                using (var aTransaction = ASPropertyAutoTransaction.BeginTransaction(this, "SIDSTARCalculationOptions"))
                {
                    m_SIDSTARCalculationOptions = value as ESIDSTARCalculationSpecification;
                    if (m_SIDSTARCalculationOptions != null)
                    {
                        m_SIDSTARCalculationOptions.TransactionController = m_subject;
                        aTransaction.Commit();
                    }
                }
            }
        }

        public string RouteToALT2 { get; set; }

        /// <summary>
        /// Matches on the runtime type and returns true only for an EUserAirport instance; null and
        /// every other IAirport give false.
        /// </summary>
        private bool IsAirportUserDefined(IAirport airport)
        {
            if (airport == null)
            {
                return false;
            }
            switch (airport)
            {
                case EUserAirport euserAirport:
                    return true;
                default:
                    return false;
            }
        }

        #region ROUTING

        /// <summary>
        ///     Gets or sets the ALT1Route
        /// </summary>
        public EFlightRoute ALT1Route
        {
            get
            {
                return m_ALT1Route;
            }

            set
            {
                // A non-null route is bound to m_subject and sets
                // ShouldFlightlevelAlt1ChangeDueToRouteChange. Assigning null clears the route and
                // leaves the flag untouched. The transaction commits in both cases.
                using (var aTransaction = ASPropertyAutoTransaction
                                          .BeginTransaction(this, Entity.EFlightDataChangedGroups.Route, "ALT1Route"))
                {
                    m_ALT1Route = value;
                    if (m_ALT1Route != null)
                    {
                        m_ALT1Route.TransactionController = m_subject;
                        ShouldFlightlevelAlt1ChangeDueToRouteChange = true;
                    }

                    aTransaction.Commit();
                }
            }
        }

        public EFlightRoute ALT2Route
        {
            get
            {
                return m_ALT2Route;
            }

            set
            {
                // Same pattern as ALT1Route: a non-null route gets m_subject and raises the ALT2
                // flight-level flag, while null only clears the field.
                using (var aTransaction = ASPropertyAutoTransaction
                                          .BeginTransaction(this, Entity.EFlightDataChangedGroups.Route, "ALT2Route"))
                {
                    m_ALT2Route = value;
                    if (m_ALT2Route != null)
                    {
                        m_ALT2Route.TransactionController = m_subject;
                        ShouldFlightlevelAlt2ChangeDueToRouteChange = true;
                    }

                    aTransaction.Commit();
                }
            }
        }

        public EFlightRoute DALTRoute
        {
            get
            {
                return m_DALTRoute;
            }

            set
            {
                // Same pattern as ALT1Route, here raising
                // ShouldFlightlevelDAltChangeDueToRouteChange for a non-null route.
                using (var aTransaction = ASPropertyAutoTransaction
                                          .BeginTransaction(this, Entity.EFlightDataChangedGroups.Route, "DALTRoute"))
                {
                    m_DALTRoute = value;
                    if (m_DALTRoute != null)
                    {
                        m_DALTRoute.TransactionController = m_subject;
                        ShouldFlightlevelDAltChangeDueToRouteChange = true;
                    }

                    aTransaction.Commit();
                }
            }
        }

        public EPDPRoute PDPRoute
        {
            get
            {
                return m_PDPRoute;
            }

            set
            {
                // Unlike the other route setters, this one gives the route no
                // TransactionController. A non-null route clears m_NeedPDPPlanningReCalc, and the
                // PDP flight-level flag is raised even when null is assigned.
                using (var aTransaction = ASPropertyAutoTransaction
                                          .BeginTransaction(this, Entity.EFlightDataChangedGroups.Route, "PDPRoute"))
                {
                    m_PDPRoute = value;
                    if (m_PDPRoute != null)
                    {
                        m_NeedPDPPlanningReCalc = false;
                    }

                    ShouldFlightlevelPDPChangeDueToRouteChange = true;
                    aTransaction.Commit();
                }
            }
        }


        #endregion

        #region Fuel Specification

        public EContingencyFuelSpecification ContigencySpecification { get; set; }

        #endregion

        #region FIR

        public IEnumerable<IEAirspace> FirList
        {
            get
            {
                // Returns null rather than an empty sequence when there is no FlightRoute, no FIR
                // list or an empty one, so callers must check for null.
                if (FlightRoute == null || FlightRoute.FIRList == null || !FlightRoute.FIRList.Any())
                {
                    return null;
                }
                return FlightRoute.FIRList;
            }
        }

        public List<ICountryDisplayItem> AvoidCountryList { get; set; }

        public List<IEAirspace> AvoidFIRList { get; set; }

        #endregion

        #region METADATA

        /// <summary>
        ///     Gets or sets the UniqueId
        /// </summary>
        public Guid UniqueId
        {
            get
            {
                return m_UniqueId;
            }

            set
            {
                // The identity change is grouped under MetaData, like SchGuid, FLTNumber,
                // ATCCallsign and CommercialFlightNumber below.
                using (var aTransaction = ASPropertyAutoTransaction
                                          .BeginTransaction(this, Entity.EFlightDataChangedGroups.MetaData, "UniqueId"))
                {
                    m_UniqueId = value;
                    aTransaction.Commit();
                }
            }
        }

        /// <summary>
        ///     Gets the CreatedDateTime
        /// </summary>
        public DateTime CreatedDateTime { get; }

        /// <summary>
        ///     Stores the ScheduleGUID from a flightresponese
        /// </summary>
        public Guid SchGuid
        {
            get
            {
                return m_SchGuid;
            }

            set
            {
                using (var aTransaction = ASPropertyAutoTransaction
                                          .BeginTransaction(this, Entity.EFlightDataChangedGroups.MetaData, "SchGuid"))
                {
                    m_SchGuid = value;
                    aTransaction.Commit();
                }
            }
        }

        /// <summary>
        ///     Gets or sets the flightNumber.
        ///     Do not include the callsign, just the flight number (first part)
        /// </summary>
        /// <value>
        ///     The flt number.
        /// </value>
        public string FLTNumber
        {
            get
            {
                return m_FLTNumber;
            }

            set
            {
                using (ASPropertyAutoTransaction aTransaction = ASPropertyAutoTransaction
                                                                .BeginTransaction(this, Entity.EFlightDataChangedGroups.MetaData, "FLTNumber"))
                {
                    // The previous number is kept in m_OldFLTNumber before the overwrite so the
                    // telemetry check after Commit can compare old and new.
                    m_OldFLTNumber = m_FLTNumber;
                    m_FLTNumber = value;
                    // ATCCallsign is filled from the new number only while it is null or empty.
                    // The fill goes through its setter, so that nested transaction and the
                    // performance-report update run too.
                    if (string.IsNullOrEmpty(this.ATCCallsign))
                    {
                        this.ATCCallsign = this.FLTNumber;
                    }

                    aTransaction.Commit();

                    // Tracking happens after Commit and only when a previous non-empty number
                    // differs from the new one. For example, "AB12" to "AB13" is tracked, but a
                    // first assignment from null to "AB12" is not.
                    if (!string.IsNullOrEmpty(m_OldFLTNumber) && m_OldFLTNumber != this.FLTNumber)
                    {
                        Telemetry.Track(this.User, "Flight Number changed", new Dictionary<string, string>
                            {
                                { "Original value", m_OldFLTNumber },
                                { "New value", this.FLTNumber }
                            });
                    }
                }
            }
        }

        public string ATCCallsign
        {
            get
            {
                return m_ATCCallsign;
            }

            set
            {
                using (ASPropertyAutoTransaction aTransaction = ASPropertyAutoTransaction
                                                                .BeginTransaction(this, Entity.EFlightDataChangedGroups.MetaData, "ATCCallsign"))
                {
                    // The previous callsign is kept in m_OldATCCallsign before it is overwritten.
                    m_OldATCCallsign = m_ATCCallsign;
                    m_ATCCallsign = value;
                    aTransaction.Commit();
                }
                // Runs after the transaction is disposed and on every assignment, even when the
                // callsign is unchanged, pushing Gufi and PerformanceReportFlightSpecDetails to
                // the performance report logger.
                Utility.WelnoRex.PerformanceReportLogger.UpdateFlightSpecDetails(Gufi, PerformanceReportFlightSpecDetails);
            }
        }

        public string CommercialFlightNumber
        {
            get
            {
                return m_CommercialFlightNumber;
            }

            set
            {
                using (ASPropertyAutoTransaction aTransaction = ASPropertyAutoTransaction
                                                                .BeginTransaction(this, Entity.EFlightDataChangedGroups.MetaData, "CommercialFlightNumber"))
                {
                    m_CommercialFlightNumber = value;
                    aTransaction.Commit();
                }
            }
        }

        public EFlightSpecificationState State
        {
            get
            {
                return m_State;
            }
        }

        public string AutoManual
        {
            get
            {
                return m_AutoManual;
            }

            set
            {
                // A transaction is opened when the new value is null or empty or differs from the
                // stored one. A repeated, equal non-empty value skips the write entirely.
                if (string.IsNullOrEmpty(value) || !m_AutoManual.Equals(value))
                {
                    using (ASPropertyAutoTransaction aTransaction = ASPropertyAutoTransaction.BeginTransaction(this, "AutoManual"))
                    {
                        m_AutoManual = value;
                        aTransaction.Commit();
                    }
                }
            }
        }

        #endregion

        #region Flightlevel

        public bool ShouldInitializeFlightlevel { get; set; }

        /// <summary>
        /// Recorded by SetFlightLevel before it calls the private Flightlevel setter, which reads
        /// this source to choose how the value is stored.
        /// </summary>
        public EFlightLevelSource LatestFlightLevelSource { get; private set; }

        /// <summary>
        /// An equal value returns at once, so the source is not updated. Otherwise the source is
        /// stored first, because the private setter depends on it. FlightRoute then receives
        /// Flightlevel as stored: if the setter rejected newValue as invalid, the route gets the
        /// old level again.
        /// </summary>
        public void SetFlightLevel(int newValue, EFlightLevelSource source)
        {
            if (Flightlevel == newValue) { return; }
            LatestFlightLevelSource = source;
            Flightlevel = newValue;

            if (FlightRoute != null)
            {
                FlightRoute.FlightLevel = Flightlevel;
            }
        }

        public int Flightlevel
        {
            get
            {
                return _flightLevel;
            }

            private set
            {
                // Equal or invalid levels are ignored without any transaction, so the flag below
                // keeps its value in those cases.
                if (_flightLevel == value) { return; }
                if (!IsValidFlightLevel(value)) { return; }

                // Levels whose source is Lido or Backup are written straight to the field with no
                // transaction, so no Route change is committed for them. Both this path and the
                // transaction path clear ShouldFlightlevelChangeDueToRouteChange.
                if (LatestFlightLevelSource.Equals(EFlightLevelSource.Lido) ||
                    LatestFlightLevelSource.Equals(EFlightLevelSource.Backup))
                {
                    _flightLevel = value;
                    ShouldFlightlevelChangeDueToRouteChange = false;
                    return;
                }

                using (var aTransaction = ASPropertyAutoTransaction
                                          .BeginTransaction(this, Entity.EFlightDataChangedGroups.Route, "Flightlevel"))
                {
                    _flightLevel = value;
                    aTransaction.Commit();
                    ShouldFlightlevelChangeDueToRouteChange = false;
                }
            }
        }

        public EFlightLevelSource LatestFlightLevelAlt1Source { get; private set; }

        /// <summary>
        /// The route is updated first, only when the aircraft allows the level (or there is no
        /// aircraft) and either UseInitialFlightlevelAlt1 is set or the level differs. Clearing
        /// UseInitialFlightlevelAlt1 makes the forced push a one-time event. Example: with
        /// MaxFlightLevel 410 and newValue 430, the route is not touched and the private setter
        /// rejects 430 too. LatestFlightLevelAlt1Source still changes while FlightlevelAlt1 keeps
        /// its old value.
        /// </summary>
        public void SetFlightLevelAlt1(int newValue, EFlightLevelSource source)
        {
            if (ALT1Route != null)
            {
                if ((Aircraft == null || Aircraft.Type.MaxFlightLevel >= new ASFeetFlightLevel(newValue)) &&
                    (UseInitialFlightlevelAlt1 || FlightlevelAlt1 != newValue))
                {
                    ALT1Route.FlightLevel = newValue;
                    UseInitialFlightlevelAlt1 = false;
                }
            }

            // Because the route push above runs before this early return, a route can take the
            // level while the stored FlightlevelAlt1 already equals it, which happens in the
            // initial case.
            if (FlightlevelAlt1 == newValue) { return; }
            LatestFlightLevelAlt1Source = source;
            FlightlevelAlt1 = newValue;
        }

        public int FlightlevelAlt1
        {
            get
            {
                return _flightlevelAlt1;
            }

            private set
            {
                using (var aTransaction = ASPropertyAutoTransaction
                                          .BeginTransaction(this, Entity.EFlightDataChangedGroups.Route, "FlightlevelAlt1"))
                {
                    // The even/odd check runs only when both ALT1 and DestinationAirport are
                    // known, judging the leg from DestinationAirport to ALT1; otherwise it is
                    // skipped. A rejected value leaves the field as it was and the transaction
                    // uncommitted. This setter leaves ShouldFlightlevelAlt1ChangeDueToRouteChange
                    // unchanged.
                    if (ALT1 == null ||
                        DestinationAirport == null ||
                        MFlightLevelCalculator.IsInAccordanceWithEvenOdd(value,
                            Aircraft,
                            DestinationAirport, ALT1))

                    {
                        if (Aircraft == null || Aircraft.Type.MaxFlightLevel >= new ASFeetFlightLevel(value))
                        {
                            _flightlevelAlt1 = value;
                            aTransaction.Commit();
                        }
                    }
                }
            }
        }

        public EFlightLevelSource LatestFlightLevelAlt2Source { get; private set; }

        /// <summary>
        /// Mirrors SetFlightLevelAlt1 for ALT2Route, using UseInitialFlightlevelAlt2 as the
        /// one-time force and the same maximum-level test before pushing to the route.
        /// </summary>
        public void SetFlightLevelAlt2(int newValue, EFlightLevelSource source)
        {
            if (ALT2Route != null)
            {
                if ((Aircraft == null || Aircraft.Type.MaxFlightLevel >= new ASFeetFlightLevel(newValue)) &&
                    (UseInitialFlightlevelAlt2 || FlightlevelAlt2 != newValue))
                {
                    ALT2Route.FlightLevel = newValue;
                    UseInitialFlightlevelAlt2 = false;
                }
            }

            if (FlightlevelAlt2 == newValue) { return; }
            LatestFlightLevelAlt2Source = source;
            FlightlevelAlt2 = newValue;
        }

        public int FlightlevelAlt2
        {
            get
            {
                return _flightlevelAlt2;
            }

            private set
            {
                using (var aTransaction = ASPropertyAutoTransaction
                                          .BeginTransaction(this, Entity.EFlightDataChangedGroups.Route, "FlightlevelAlt2"))
                {
                    // The even/odd leg for ALT2 starts at the airport returned by
                    // GetAlt2RouteDepartureAirport rather than at DestinationAirport. If that
                    // airport or ALT2 is null, only the maximum-level test applies.
                    IAirport alt2RouteDepartureAirport = GetAlt2RouteDepartureAirport();
                    if (alt2RouteDepartureAirport == null ||
                        ALT2 == null ||
                        MFlightLevelCalculator.IsInAccordanceWithEvenOdd(value,
                            Aircraft,
                            alt2RouteDepartureAirport, ALT2))
                    {
                        if (Aircraft == null || Aircraft.Type.MaxFlightLevel >= new ASFeetFlightLevel(value))
                        {
                            _flightlevelAlt2 = value;
                            aTransaction.Commit();
                        }
                    }
                }
            }
        }

        public EFlightLevelSource LatestFlightLevelDAltSource { get; private set; }

        /// <summary>
        /// Unlike the ALT1 and ALT2 paths, the route push has no aircraft maximum-level test, and
        /// the private setter has no checks, so any int is stored here.
        /// </summary>
        public void SetFlightLevelDAlt(int newValue, EFlightLevelSource source)
        {
            if (DALTRoute != null)
            {
                if (UseInitialFlightlevelDAlt || FlightlevelDAlt != newValue)
                {
                    DALTRoute.FlightLevel = newValue;
                    UseInitialFlightlevelDAlt = false;
                }
            }

            if (FlightlevelDAlt == newValue) { return; }
            LatestFlightLevelDAltSource = source;
            FlightlevelDAlt = newValue;
        }

        public int FlightlevelDAlt
        {
            get
            {
                return _flightlevelDAlt;
            }

            private set
            {
                using (var aTransaction = ASPropertyAutoTransaction
                                          .BeginTransaction(this, Entity.EFlightDataChangedGroups.Route, "FlightlevelDAlt"))
                {
                    // After Commit the DALT route-change flag is cleared, so a later route
                    // assignment is needed to raise it again.
                    _flightlevelDAlt = value;
                    aTransaction.Commit();
                    ShouldFlightlevelDAltChangeDueToRouteChange = false;
                }
            }
        }

        public EFlightLevelSource LatestFlightLevelPDPSource { get; private set; }

        /// <summary>
        /// The PDP level is not pushed to PDPRoute here. Only the stored level and its source
        /// change, and the private setter clears the PDP route-change flag.
        /// </summary>
        public void SetFlightLevelPDP(int newValue, EFlightLevelSource source)
        {
            if (FlightlevelPDP == newValue) { return; }
            LatestFlightLevelPDPSource = source;
            FlightlevelPDP = newValue;
        }

        public int FlightlevelPDP
        {
            get
            {
                return _flightlevelPDP;
            }

            private set
            {
                using (var aTransaction = ASPropertyAutoTransaction
                                          .BeginTransaction(this, Entity.EFlightDataChangedGroups.Route, "FlightlevelPDP"))
                {
                    _flightlevelPDP = value;
                    aTransaction.Commit();
                    ShouldFlightlevelPDPChangeDueToRouteChange = false;
                }
            }
        }

        public int FlightlevelRcfAlt
        {
            get
            {
                return _flightlevelRcfAlt;
            }

            set
            {
                using (var aTransaction = ASPropertyAutoTransaction
                                          .BeginTransaction(this, Entity.EFlightDataChangedGroups.Route, "FlightlevelRcfAlt"))
                {
                    // This setter is public and records no source. The even/odd check runs from
                    // RCFAirport to RCFAlternate when both are set, and the aircraft maximum-level
                    // test applies whenever an aircraft is present.
                    if (RCFAlternate == null ||
                        RCFAirport == null ||
                        MFlightLevelCalculator.IsInAccordanceWithEvenOdd(value,
                            Aircraft,
                            RCFAirport, RCFAlternate))
                    {
                        if (Aircraft == null || Aircraft.Type.MaxFlightLevel >= new ASFeetFlightLevel(value))
                        {
                            _flightlevelRcfAlt = value;
                            aTransaction.Commit();
                        }
                    }
                }
            }
        }

        #endregion

        #region Aircraft

        public ASMass BallastFuel
        {
            get
            {
                // A missing AircraftState, Structure or FuelTankList yields 0 lb instead of an
                // exception; otherwise the ballast weight is totalled from the tank list.
                if (AircraftState == null || AircraftState.Structure == null ||
                    AircraftState.Structure.FuelTankList == null)
                {
                    return ASMass.Create<Pound>(0);
                }
                return AircraftState.Structure.FuelTankList.TotalBallastWeight();
            }

            set
            {
                // Comparing through the getter means an unchanged value makes no call to
                // SetBallastFuel. No transaction is opened for this property.
                if (BallastFuel != value)
                {
                    AircraftState.Structure.FuelTankList.SetBallastFuel(value);
                }
            }
        }

        public ASMass ActualFuel
        {
            get
            {
                // The total is recomputed from the tank list on each read and cached in
                // m_TotalFuel. A null chain or a zero total returns a fresh 0 kg mass.
                m_TotalFuel = AircraftState?.Structure?.FuelTankList?.TotalFuelWeight();
                if (m_TotalFuel != null &&
                    m_TotalFuel != ASMass.Create<Kilogram>(0))
                {
                    return m_TotalFuel;
                }

                return ASMass.Create<Kilogram>(0);
            }

            set
            {
                using (var aTransaction = ASPropertyAutoTransaction
                                          .BeginTransaction(this, Entity.EFlightDataChangedGroups.AircraftData, "ActualFuel"))
                {
                    var values = AircraftState.Structure.FuelTankList.TotalFuelWeight();
                }
            }
        }

        public ASMass ManualFuel
        {
            get
            {
                // Reports the policy's own value when the policy is manually specified; for any
                // other or absent policy it falls back to ActualFuel.
                return m_FuelPolicy?.PolicyType == FuelLoadPolicyType.ManuallySpecifiedPolicy ?
                                                 ((EValueFuelPolicy)m_FuelPolicy).Value : ActualFuel;
            }

            set
            {
                using (var aTransaction = ASPropertyAutoTransaction
                                          .BeginTransaction(this, Entity.EFlightDataChangedGroups.AircraftData, "ManualFuel"))
                {
                    // ActualFuel is assigned first inside the same AircraftData transaction. The
                    // policy is then made to carry the value as a manually specified
                    // EValueFuelPolicy.
                    ActualFuel = value;
                    if (FuelPolicy != null &&
                        FuelPolicy is EValueFuelPolicy &&
                        FuelPolicy.PolicyType == FuelLoadPolicyType.ManuallySpecifiedPolicy)
                    {
                        // An existing manual policy is replaced only when its value differs. For
                        // example, a policy holding 5000 kg stays the same object when 5000 kg is
                        // set again, but setting 6000 kg creates a new one. A non-manual or absent
                        // policy is always replaced, through the field rather than the FuelPolicy
                        // property.
                        if ((FuelPolicy as EValueFuelPolicy).Value != value)
                        {
                            m_FuelPolicy = new EValueFuelPolicy(FuelLoadPolicyType.ManuallySpecifiedPolicy, value);
                        }
                    }
                    else
                    {
                        m_FuelPolicy = new EValueFuelPolicy(FuelLoadPolicyType.ManuallySpecifiedPolicy, value);
                    }
                    aTransaction.Commit();
                }
            }
        }

        public NextLegFuelPolicySettings NextLegFuelPolicy
        {
            get
            {
                // With no policy, the next-leg setting defaults to FuelOnBoartd.
                if (FuelPolicy == null)
                {
                    return NextLegFuelPolicySettings.FuelOnBoartd;
                }
                return FuelPolicy.NextLegFuelPolicy;
            }
        }

        public ASMass CompanyFuel
        {
            get
            {
                // Fallback order: no policy gives 0 lb, without consulting the aircraft. Otherwise
                // the policy's company fuel is used when defined, then the aircraft type's company
                // fuel, and finally 0 lb.
                if (FuelPolicy == null)
                {
                    return ASMass.Create<Pound>(0);
                }

                if (FuelPolicy.IsCompanyFuelDefined())
                {
                    return FuelPolicy.CompanyFuel;
                }

                if (Aircraft != null && Aircraft.Type.CompanyFuel != null)
                {
                    return Aircraft.Type.CompanyFuel;
                }

                return ASMass.Create<Pound>(0);
            }

            set
            {
                using (var aTransaction = ASPropertyAutoTransaction
                                          .BeginTransaction(this, "CompanyFuel"))
                {
                    // The value is written into the policy itself. When there is no policy,
                    // nothing is stored.
                    if (FuelPolicy == null) { return; }
                    FuelPolicy.CompanyFuel = value;
                    aTransaction.Commit();
                }
            }
        }

        #endregion

        #region DepartureAirportParameters

        public IETaxiSpecification TaxiSpecification
        {
            get
            {
                return taxiSpecification;
            }

            set
            {
                // This transaction passes only a property name, with no change group, as the
                // HoldingFuelSpecification, CompanyFuel, AutoManual and SIDSTARCalculationOptions
                // setters also do.
                using (var aTransaction = ASPropertyAutoTransaction
                                          .BeginTransaction(this, "TaxiSpecification"))
                {
                    taxiSpecification = value;
                    aTransaction.Commit();
                }
            }
        }
        #endregion

        #region Holding Fuel

        public EHoldingFuelSpecification HoldingFuelSpecification
        {
            get
            {
                return m_HoldingFuelSpecification;
            }

            set
            {
                // Like TaxiSpecification, the assignment is wrapped in a transaction without a
                // change group and is committed unconditionally.
                using (var aTransaction = ASPropertyAutoTransaction
                                          .BeginTransaction(this, "HoldingFuelSpecication"))
                {
                    m_HoldingFuelSpecification = value;
                    aTransaction.Commit();
                }
            }
        }

        #endregion
    }
}
