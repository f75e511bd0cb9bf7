/*
 * Holds the load, fuel, diversion, PDP-planning, FMS-upload and wind-export settings of a flight
 * specification. Most setters open an ASPropertyAutoTransaction on this object, naming a change
 * group and the property, assign the backing field and commit; the plain setters skip that step.
 * Some setters cascade into shared state. ShouldCarryMaxCargo refills cargo and forces
 * AllowCargoOffLoad. RCFWaypoint can rebuild RCFRoute. Clearing IsPDPPlanningFlight or requesting
 * NeedPDPPlanningReset wipes the PDP results. SelectedWindType resets the stored wind value.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Domain.ASFlight.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utilities.ASDesignPatterns;
using SelnoTix.Utilities.ASDesignPatterns.TransactionControl;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.ASRoute.Route_entities;
using SelnoTix.Utility.ASUnits.Speed;
using SelnoTix.Utility.ASUnits.Time;
using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using global::ASInterfaces.ManagerInterfaces;
using System.Collections;

namespace SelnoTix.Domain.ASFlight.FlightSpecification
{
    /// <summary>
    /// The specification for a flight. The sub-specifications are used to
    /// help the specification be more readable
    /// </summary>
    public partial class EFlightSpecification : IEFlightSpecification
    {

        #region Reserve Fuel Specification

        /// <summary>
        /// Sets or Gets the Reseverce fuel specification to be uses in the flight.
        /// </summary>
        public IEReserveFuelSpecification ReserveFuelSpecification
        {
            get { return m_FuelReserveSpecification; }

            set
            {
                // Unlike the other transactional setters in this part of the class, this one
                // reports its change under ASDataChangedGroup.DefaultGroup rather than an
                // EFlightDataChangedGroups value. There is no equality check, so assigning the
                // same specification still opens and commits a transaction.
                using (var tempTransaction = ASPropertyAutoTransaction.BeginTransaction(this, ASDataChangedGroup.DefaultGroup, new[] { "ReserveFuelSpecification" }))
                {
                    m_FuelReserveSpecification = value;
                    tempTransaction.Commit();
                }
            }
        }

        #endregion Reserve Fuel Specification

        #region Pax And Cargo

        /// <summary>
        /// Cache the last actual fuel when switching the "ShouldCarryMaxCargo" on and off
        /// </summary>
        public double LastActualFuel { get; set; }

        /// <summary>
        /// Cache the last aircraft TOW limit when switching the "ShouldCarryMaxCargo" on and off
        /// </summary>
        public double LastAircraftTakeOffMassLimit { get; set; }

        /// <summary>
        /// Cache the last aircraft landing limit when switching the "ShouldCarryMaxCargo" on and off
        /// </summary>
        public double LastAircraftLandingMassLimit { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether [should carry max cargo and full fuel].
        /// </summary>
        /// <value><c>true</c> if [should carry max cargo]; otherwise, <c>false</c>.</value>
        public bool ShouldCarryMaxCargo
        {
            get
            {
                return m_ShouldCarryMaxCargo;
            }

            set
            {
                using (var tempTransaction = ASPropertyAutoTransaction.BeginTransaction(this, EFlightDataChangedGroups.AircraftData, new[] { "ShouldCarryMaxCargo" }))
                {
                    // The field must be written before the branches below. In the false branch,
                    // AllowCargoOffLoad = false throws while ShouldCarryMaxCargo still reads true,
                    // so this order is what lets the flag be switched off.
                    m_ShouldCarryMaxCargo = value;

                    if (value)
                    {
                        //manage the pax and cargo weight with the settings for max cargo and full fuel
                        LastActualFuel = 0.0;
                        // All three caches are zeroed whenever max cargo is switched on, so any
                        // values stored during an earlier on/off cycle are discarded.
                        LastAircraftTakeOffMassLimit = 0.0;
                        LastAircraftLandingMassLimit = 0.0;
                        // Empties the cargo compartments and refills them to their full remaining
                        // capacity; SetMaxCargo does nothing when AircraftState is null.
                        SetMaxCargo();

                        // Allow off load of cargo to achieve load plan
                        AllowCargoOffLoad = true;

                        // Turn off standard luggage
                        AircraftState.Structure.PaxCompartmentList.StandardLuggageEnabled = false;
                    }
                    else
                    {
                        // Automatically turn off off load of cargo 
                        AllowCargoOffLoad = false;
                    }

                    // The nested AllowCargoOffLoad assignment runs its own transaction inside this
                    // one, and this commit closes the outer one.
                    tempTransaction.Commit();
                }
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether Passenger off load is allowed to achieve the load plan
        /// for max payload and full fuel
        /// </summary>
        public bool AllowPaxOffLoad
        {
            get
            {
                return m_AllowPaxOffLoad;
            }

            set
            {
                // No transaction and no guard, unlike AllowCargoOffLoad, so passenger off load can
                // be toggled whatever ShouldCarryMaxCargo is.
                m_AllowPaxOffLoad = value;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether Cargo off load is allowed to achieve the load plan
        /// for max payload and full fuel
        /// </summary>
        public bool AllowCargoOffLoad
        {
            get
            {
                return m_AllowCargoOffLoad;
            }

            set
            {
                // Enabling is always accepted. Disabling is rejected with ArgumentException while
                // ShouldCarryMaxCargo is true, because max-cargo planning depends on cargo being
                // off-loadable.
                if (ShouldCarryMaxCargo && !value)
                {
                    throw new ArgumentException("Cannot disable cargo off load when carry max is true");
                }

                using (var tempTransaction = ASPropertyAutoTransaction.BeginTransaction(this, EFlightDataChangedGroups.AircraftData,
                    new[] { "AllowCargoOffLoad" }))
                {
                    m_AllowCargoOffLoad = value;
                    tempTransaction.Commit();
                }
            }
        }

        /// <summary>
        /// true indicates, Under fuel flag can be checked
        /// </summary>
        public bool AllowUnderFuel { get; set; }

        private void SetMaxPax()
        {
            // Emptying first means the free-seat count read on the next line covers every seat.
            // Without it, passengers already seated would be left in place and only the rest
            // added.
            AircraftState.Structure.PaxCompartmentList.EmptyPaxCompartments();
            // Fills every free seat with adult passengers; the trailing true argument is passed to
            // SetPax as shown.
            AircraftState.Structure.PaxCompartmentList.SetPax(AircraftState.Structure.PaxCompartmentList.TotalNumberOfFreeSeats(), PaxTypes.Adult, true);
        }

        private void SetMaxCargo()
        {
            if (AircraftState != null)
            {
                // Cargo is removed before the capacity is read, so TotalRemainingCapacity is
                // measured with no cargo loaded and the whole of it is then set as Load cargo.
                AircraftState.Structure.CargoCompartmentList.RemoveAllCargo();
                AircraftState.Structure.CargoCompartmentList.SetWeight(AircraftState.Structure.CargoCompartmentList.TotalRemainingCapacity(), CargoType.Load);
            }
        }

        #endregion Pax And Cargo

        /// <summary>
        /// Gets or sets a value indicating whether Mass and Balance warnings should be added to the flightlog
        /// </summary>
        public bool ShowMassAndBalanceWarningsOnFlightlog
        {
            get { return m_ShowMassAndBalanceWarningsOnFlightlog; }
            set { m_ShowMassAndBalanceWarningsOnFlightlog = value; }
        }

        /// <summary>
        /// Sets or Gets the Fuel Policy to be uses in the flight.
        /// </summary>
        public EFuelPolicy FuelPolicy
        {
            get { return m_FuelPolicy; }

            set
            {
                using (var tempTransaction = ASPropertyAutoTransaction.BeginTransaction(this, EFlightDataChangedGroups.AircraftData, new[] { "FuelPolicy" }))
                {
                    // Keeps the previous non-null policy. After assigning A, then null, then B,
                    // m_OldFuelPolicy still holds A, because the null step was never copied into
                    // it.
                    if (m_FuelPolicy != null)
                    {
                        m_OldFuelPolicy = m_FuelPolicy;
                    }
                    m_FuelPolicy = value;
                    tempTransaction.Commit();
                }
            }
        }

        #region Reduced Contingency Fuel

        public bool IsReducedContingencyFuel
        {
            get { return m_IsReducedContingencyFuel; }
            set
            {
                // The early return means assigning the current value opens no transaction, so no
                // Route change is raised for a no-op.
                if (m_IsReducedContingencyFuel == value) return;
                using (var tempTransaction = ASPropertyAutoTransaction.BeginTransaction(this, EFlightDataChangedGroups.Route, new[] { "IsReducedContingencyFuel" }))
                {
                    m_IsReducedContingencyFuel = value;
                    tempTransaction.Commit();
                }
            }
        }

        public string RCFWaypoint
        {
            get { return m_RCFWaypoint; }
            set
            {
                // Comparison uses string ==, which compares content, so re-assigning an equal
                // waypoint name is ignored.
                if (m_RCFWaypoint == value) return;
                using (var tempTransaction = ASPropertyAutoTransaction.BeginTransaction(this, EFlightDataChangedGroups.Route, new[] { "RCFWaypoint" }))
                {
                    m_RCFWaypoint = value;
                    // Setting the waypoint to null leaves RCFRoute as it is; only a non-null
                    // waypoint can trigger a rebuild.
                    if (m_RCFWaypoint != null)
                    {
                        // A default route for RCFAirport replaces the current one when no route
                        // exists, its ATC route text is empty, or the text does not contain the
                        // waypoint. Contains is a plain substring test, so waypoint "ABC" counts
                        // as present in "XABCY". The assignment goes through the RCFRoute setter
                        // and opens a nested transaction there.
                        if (RCFRoute == null || string.IsNullOrEmpty(RCFRoute.ATCRoute) || !RCFRoute.ATCRoute.Contains(m_RCFWaypoint)) RCFRoute = CreateDefaultRCFRoute(RCFAirport);
                    }
                    tempTransaction.Commit();
                }
            }
        }

        public ERCFRoute RCFRoute
        {
            get { return m_RCFRoute; }
            set
            {
                // Uses == on ERCFRoute, which compares references unless that type overloads the
                // operator; assigning the same instance is skipped.
                if (m_RCFRoute == value) return;
                using (var tempTransaction = ASPropertyAutoTransaction.BeginTransaction(this, EFlightDataChangedGroups.Route, new[] { "RCFRoute" }))
                {
                    m_RCFRoute = value;
                    tempTransaction.Commit();
                }
            }
        }

        public EFlightRoute RCFALTRoute
        {
            get { return m_RCFALTRoute; }
            set
            {
                // Same early exit as RCFRoute: the same route instance opens no transaction.
                if (m_RCFALTRoute == value) return;
                using (var tempTransaction = ASPropertyAutoTransaction.BeginTransaction(this, EFlightDataChangedGroups.Route, new[] { "RCFALTRoute" }))
                {
                    m_RCFALTRoute = value;
                    tempTransaction.Commit();
                }
            }
        }

        #endregion

        public bool IsERAFlight
        {
            get { return m_IsERAFlight; }
            set
            {
                // Skips the transaction when the flag is unchanged.
                if (m_IsERAFlight == value) return;
                using (var tempTransaction = ASPropertyAutoTransaction.BeginTransaction(this, EFlightDataChangedGroups.Route,
                               new[] { "IsERAFlight" }))
                {
                    m_IsERAFlight = value;
                    tempTransaction.Commit();
                }

            }
        }

        public bool IsExOPSFlight
        {
            get { return m_IsExOPSFlight; }
            // Plain field write with no transaction. Changing it alters what ExOPSAirportList
            // returns without raising a change.
            set { m_IsExOPSFlight = value; }
        }

        public IEETOPSCircle ETOPSCircleCustom
        {
            get { return m_ETOPSCircleCustom; }
            set
            {
                // No equality check, so every assignment, including the same circle, opens and
                // commits a Route transaction.
                using (var tempTransaction = ASPropertyAutoTransaction.BeginTransaction(this, EFlightDataChangedGroups.Route,
                              new[] { "ETOPSCircleCustom" }))
                {
                    m_ETOPSCircleCustom = value;
                    tempTransaction.Commit();
                }

            }
        }

        public Dictionary<int, IEETOPSCircle> ETOPSCirclesStructual
        {
            get { return m_ETOPSCirclesStructual; }
            set
            {
                // Only replacing the whole dictionary is recorded. Adding or removing entries
                // through the getter's instance bypasses the transaction.
                using (var tempTransaction = ASPropertyAutoTransaction.BeginTransaction(this, EFlightDataChangedGroups.Route,
                              new[] { "ETOPSCirclesStructual" }))
                {
                    m_ETOPSCirclesStructual = value;
                    tempTransaction.Commit();
                }

            }
        }

        public TimeSpan ETOPSFlightTime
        {
            get { return m_EtopsFlightTime; }
            set
            {
                // Committed even when the time is unchanged, because the setter has no equality
                // check.
                using (var tempTransaction = ASPropertyAutoTransaction.BeginTransaction(this, EFlightDataChangedGroups.Route,
                             new[] { "ETOPSFlightTime" }))
                {
                    m_EtopsFlightTime = value;
                    tempTransaction.Commit();
                }
            }
        }

        public ASLength ETOPSFlightDistance
        {
            get { return m_EtopsFlightDistance; }
            set
            {
                // Stored as given; a null ASLength is accepted.
                using (var tempTransaction = ASPropertyAutoTransaction.BeginTransaction(this, EFlightDataChangedGroups.Route,
                             new[] { "ETOPSFlightDistance" }))
                {
                    m_EtopsFlightDistance = value;
                    tempTransaction.Commit();
                }
            }
        }

        #region PDP Planning
        /// <summary>
        /// Get or set whether to set this flight as a PDP planning one
        /// </summary>
        public bool IsPDPPlanningFlight
        {
            get { return m_IsPDPPlanningFlight; }
            set
            {
                // The whole reset below runs inside this single transaction, so listeners see one
                // IsPDPPlanningFlight change.
                using (var tempTransaction = ASPropertyAutoTransaction.BeginTransaction(this, EFlightDataChangedGroups.Route, new[] { "IsPDPPlanningFlight" }))
                {
                    m_IsPDPPlanningFlight = value;
                    // Turning PDP planning off clears its cached results by writing the fields
                    // directly. No separate changes are raised for the recalc flag, point, route,
                    // alternate airport or isolated-aerodrome flag. Turning it on clears nothing.
                    if (!value)
                    {
                        m_NeedPDPPlanningReCalc = false;
                        m_PdpPoint = null;
                        m_PDPRoute = null;
                        m_PDPEnrouteAlternateAirport = null;
                        m_ShouldUseIsolatedAerodromeProcedure = false;
                    }
                    tempTransaction.Commit();
                }
            }
        }

        /// <summary>
        /// Get or set whether need to recalculate the variables for PDP planning
        /// </summary>
        public bool NeedPDPPlanningReCalc
        {
            get { return m_NeedPDPPlanningReCalc; }
            // Plain flag with no transaction.
            set { m_NeedPDPPlanningReCalc = value; }
        }

        public bool NeedPDPPlanningReset
        {
            get
            {
                return m_NeedPDPPlanningReset;
            }
            set
            {
                m_NeedPDPPlanningReset = value;
                
                // Only true has side effects. It raises the stop flag and discards the PDP point
                // and route, while the enroute alternate airport and the isolated-aerodrome
                // setting are kept. Setting false touches nothing else.
                if (value)
                {
                    // Assigned through the property, which is a plain field write, so no
                    // transaction is involved.
                    NeedPDPPlanningCalculationStopped = true;
                    m_PdpPoint = null;
                    m_PDPRoute = null;
                }
            }
        }

        /// <summary>
        /// Get or set whether need to stop the stepping calculation algorithm for PDP planning
        /// </summary>
        public bool NeedPDPPlanningCalculationStopped
        {
            get { return m_NeedPDPPlanningCalculationStopped; }
            // Plain flag with no transaction; it is also set to true by a NeedPDPPlanningReset of
            // true.
            set { m_NeedPDPPlanningCalculationStopped = value; }
        }
        #endregion

        public int IcingPercentage { get; set; }

        #region Time Based Diversion

        public TimeSpan AdequateFlightTime
        {
            get { return m_AdequateFlightTime; }
            set
            {
                // No equality check, so every assignment opens and commits a Route transaction;
                // AdequateDistance reads this value.
                using (var tempTransaction = ASPropertyAutoTransaction.BeginTransaction(this, EFlightDataChangedGroups.Route,
                             new[] { "AdequateFlightTime" }))
                {
                    m_AdequateFlightTime = value;
                    tempTransaction.Commit();
                }
            }
        }

        public ASLength AdequateFlightDistance
        {
            get { return m_AdequateFlightDistance; }
            set
            {
                // Stored as given; AdequateDistance treats a null value as not set.
                using (var tempTransaction = ASPropertyAutoTransaction.BeginTransaction(this, EFlightDataChangedGroups.Route,
                             new[] { "AdequateFlightDistance" }))
                {
                    m_AdequateFlightDistance = value;
                    tempTransaction.Commit();
                }
            }
        }

        public ASLength AdequateDistance
        {
            get
            {
                // A null distance yields null rather than an exception.
                if (AdequateFlightDistance == null) return null;
                // A zero time, or one smaller than double.Epsilon, also yields null, so the
                // division below never divides by zero.
                if (System.Math.Abs(AdequateFlightTime.TotalMinutes) < double.Epsilon) return null;
                // Scales the distance to a one-hour equivalent: nautical miles divided by minutes,
                // times 60. For 210 NM over 30 minutes the result is 210 / 30 * 60 = 420 NM.
                return ASLength.Create(new NauticalMile(), AdequateFlightDistance.In<NauticalMile>() / AdequateFlightTime.TotalMinutes * 60);
            }
        }

        #endregion

        #region Ex Ops Airport
        public List<IAirport> ExOPSAirportList 
        {
            get
            {
                // The stored list is hidden while IsExOPSFlight is false, so callers get null even
                // if a list was assigned earlier.
                if (!IsExOPSFlight) return null;
                return m_ExOPSAirportList;
            }
            set
            {
                // Stored regardless of IsExOPSFlight, so the list becomes visible again once that
                // flag is set.
                m_ExOPSAirportList = value;
            }
        }
        #endregion

        public IEnumerable<IEStandardAlternateAirport> StandardAlternateAirportList
        {
            get { return m_StandardAlternateAirportList; }
            set
            {
                // The sequence reference is stored as given, with no copy and no equality check.
                using (var tempTransaction = ASPropertyAutoTransaction.BeginTransaction(this, EFlightDataChangedGroups.Route,
                             new[] { "StandardAlternateAirportList" }))
                {
                    m_StandardAlternateAirportList = value;
                    tempTransaction.Commit();
                }

            }
        }

        public IEnumerable<IEFlightRoute> StandardAlternateATCRouteList
        {
            get { return m_StandardAlternateATCRouteList; }
            set
            {
                // Like the airport list above, every assignment opens and commits a Route
                // transaction.
                using (var tempTransaction = ASPropertyAutoTransaction.BeginTransaction(this, EFlightDataChangedGroups.Route,
                              new[] { "StandardAlternateATCRouteList" }))
                {
                    m_StandardAlternateATCRouteList = value;
                    tempTransaction.Commit();
                }

            }
        }

        #region Adequate Airport Services

        /// <summary>
        /// Gets or sets the adequate airport list for adequate airport service.
        /// </summary>
        /// <value>The adequate airport list.</value>
        public IEnumerable<IAirport> AdequateAirportList
        {
            get { return m_AdequateAirportList; }
            // Plain field write with no transaction, unlike the available and user-defined lists
            // below.
            set { m_AdequateAirportList = value; }
        }
        /// <summary>
        /// Gets or sets the available adequate airport list for adequate airport service.
        /// </summary>
        /// <value>The available adequate airport list.</value>
        public IEnumerable<IAirport> AvailableAdequateAirportList
        {
            get { return m_AvailableAdequateAirportList; }
            set
            {
                // Setting null over null is a no-op.
                if (m_AvailableAdequateAirportList == null && value == null) return;
                // Uses Equals on the current sequence, which for most collection types compares
                // references unless overridden. A new sequence holding the same airports therefore
                // still opens a transaction. When the current list is null and value is not, this
                // line is skipped and the assignment proceeds.
                if (m_AvailableAdequateAirportList != null && m_AvailableAdequateAirportList.Equals(value)) return;
                using (var tempTransaction = ASPropertyAutoTransaction.BeginTransaction(this, EFlightDataChangedGroups.Route,
                             new[] { "AvailableAdequateAirportList" }))
                {
                    m_AvailableAdequateAirportList = value;
                    tempTransaction.Commit();
                }
            }
        }

        /// <summary>
        /// Gets or sets the available adequate airport list by user that can be selectable.
        /// </summary>
        /// <value>The available adequate airport list.</value>
        public IEnumerable<IAirport> UserDefinedAdequateAirportList
        {
            get { return m_UserDefinedAdequateAirportList; }
            set
            {
                // Same guards as AvailableAdequateAirportList: null over null, or an Equals match
                // on the current sequence, returns without a transaction.
                if (m_UserDefinedAdequateAirportList == null && value == null) return;
                if (m_UserDefinedAdequateAirportList != null && m_UserDefinedAdequateAirportList.Equals(value)) return;
                using (var tempTransaction = ASPropertyAutoTransaction.BeginTransaction(this, EFlightDataChangedGroups.Route,
                              new[] { "UserDefinedAdequateAirportList" }))
                {
                    m_UserDefinedAdequateAirportList = value;
                    tempTransaction.Commit();
                }
            }
        }

        /// <summary>
        /// To determine whether the available adequate airport list is assigned by user or not.
        /// </summary>
        /// <value>true if available adequate airport list is assigned by user; otherwise, false.</value>
        public bool IsAvailableAdequateAirportListUserDefined { get; set; }

        #endregion Adequate Airport Services

        #region Driftdown

        public IEnumerable<IAirport> DriftdownAirportList
        {
            get { return m_DriftdownAirportList; }
            set
            {
                // Same null and Equals guards as the adequate airport lists, so only an assignment
                // that looks different raises a Route change.
                if (m_DriftdownAirportList == null && value == null) return;
                if (m_DriftdownAirportList != null && m_DriftdownAirportList.Equals(value)) return;
                using (var tempTransaction = ASPropertyAutoTransaction.BeginTransaction(this, EFlightDataChangedGroups.Route,
                              new[] { "DriftdownAirportList" }))
                {
                    m_DriftdownAirportList = value;
                    tempTransaction.Commit();
                }
            }
        }

        #endregion Driftdown

        #region Single Engine Operations
        public Entity.FlightSpecification.ISingleEngineOpsData DestinationSingleEngineOpsData { get; set; }
        #endregion Single Engine Operations

        #region FMS Upload

        /// <summary>
        /// Sets or gets if the flight should be uploaded to a fms
        /// </summary>
        public bool ShouldUploadFMS
        {
            get { return m_ShouldUploadFMS; }

            set
            {
                // Upload settings report their changes under the MetaData group rather than Route
                // or AircraftData.
                using (var tempTransaction = ASPropertyAutoTransaction.BeginTransaction(this, EFlightDataChangedGroups.MetaData, new[] { "ShouldUploadFMS" }))
                {
                    m_ShouldUploadFMS = value;
                    tempTransaction.Commit();
                }
            }
        }

        /// <summary>
        /// Shows if the upload to fms feature is enabled
        /// </summary>
        public bool IsUploadFMSEnabled
        {
            get { return m_IsUploadFMSEnabled; }

            set
            {
                // No equality check, so re-assigning the same value still commits a MetaData
                // transaction.
                using (var tempTransaction = ASPropertyAutoTransaction.BeginTransaction(this, EFlightDataChangedGroups.MetaData, new[] { "IsUploadFMSEnabled" }))
                {
                    m_IsUploadFMSEnabled = value;
                    tempTransaction.Commit();
                }
            }
        }

        /// <summary>
        /// Sets or gets if the flight should be uploaded to a fms
        /// </summary>

        public bool ShouldUploadSET { get
            {
                return this.m_ShouldUploadSET;
            }

            set
            {
                // Same transactional pattern as ShouldUploadFMS, under the MetaData group.
                using (var tempTransaction = ASPropertyAutoTransaction.BeginTransaction(this, EFlightDataChangedGroups.MetaData, new[] { "ShouldUploadSET" }))
                {
                    this.m_ShouldUploadSET = value;
                    tempTransaction.Commit();
                }
            }
        }

        #endregion FMS Upload Service


        #region Wind Export

        public IEWindType SelectedWindType
        {
            get
            {
                return m_SelectedWindType;
            }

            set
            {
                // An unchanged instance is normally skipped, but a CustomizedHistoricalWindType
                // always passes. Re-selecting it therefore re-runs the transaction and resets the
                // wind value.
                if (m_SelectedWindType != value || value is CustomizedHistoricalWindType)
                {
                    using (var tempTransaction = ASPropertyAutoTransaction.BeginTransaction(this, EFlightDataChangedGroups.Route, new[] { "SelectedWindType" }))
                    {
                        m_SelectedWindType = value;

                        // Any selection other than FixedComponentWindType resets the value to 0.
                        // The field is written directly, so no separate SelectedWindTypeValue
                        // change is raised; it is covered by this transaction.
                        if (!(m_SelectedWindType is FixedComponentWindType))
                        {
                            m_SelectedWindTypeValue = 0;
                        }
                        tempTransaction.Commit();
                    }
                }
            }
        }

        public int SelectedWindTypeValue
        {
            get
            {
                return m_SelectedWindTypeValue;
            }

            set
            {
                // The value is stored whatever the selected wind type is. A later SelectedWindType
                // change to a non-fixed type sets it back to 0.
                using (var tempTransaction = ASPropertyAutoTransaction.BeginTransaction(this, EFlightDataChangedGroups.Route, new[] { "SelectedWindTypeValue" }))
                {
                    m_SelectedWindTypeValue = value;
                    tempTransaction.Commit();
                }
            }
        }

        #endregion
    }
}
