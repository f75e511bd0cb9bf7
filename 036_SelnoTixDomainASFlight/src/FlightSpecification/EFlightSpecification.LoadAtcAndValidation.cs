/*
 * Part of the flight specification: it works out masses and souls on board from the selected load
 * type, builds the ATC item 18 text, holds flight options, and validates the flight for data
 * binding. Most setters wrap their assignment in an ASPropertyAutoTransaction begun on this
 * object, often tagged with a data-changed group, and commit it. When the TransactionController
 * set here ends a transaction, handleTransactionEnded raises FlightSpecificationChanged and then
 * at most one each of RouteChanged, AircraftChanged and MetaDataChanged, chosen by the groups in
 * that transaction. The controller setter also hands the controller to the aircraft state and
 * sub-specifications present at that moment, so those objects must be assigned before it.
 */
using System;
using System.ComponentModel;
using System.Linq;
using SelnoTix.Utilities.ASDesignPatterns.TransactionControl;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.Entity_Interfaces;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASUnits.Pressure;
using SelnoTix.Utility.ASUnits.Currency;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Domain.ASFlight.Ressources;
using SelnoTix.Domain.ASFlight.ExtensionMethods;
using SelnoTix.Domain.ASFlight.Entity;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification;
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.Aircraft.Entity;
using SelnoTix.Domain.ASInterfaces.Enums;


namespace SelnoTix.Domain.ASFlight.FlightSpecification
{
    public partial class  EFlightSpecification : IEFlightSpecification, IDataErrorInfo
    {
        #region properties

        /// <summary>
        /// Setter acts only when the value differs from the current one, compared with Equals on
        /// the stored value, so the stored load type must be non-null before any assignment.
        /// </summary>
        public IELoadType SelectedLoadType { get { return m_SelectedLoadType; }
            set { 
                if (!this.m_SelectedLoadType.Equals(value))
                {
                    using (ASPropertyAutoTransaction t = ASPropertyAutoTransaction.BeginTransaction(this, EFlightDataChangedGroups.MetaData, "SelectedLoadType"))
                    {
                        // Both cargo flags are reset inside the same MetaData transaction as the
                        // new load type, so listeners see the reset and the type change as one
                        // committed change.
                        this.m_ShouldCarryMaxCargo = false;
                        this.m_AllowCargoOffLoad = false;

                        this.m_SelectedLoadType = value;
                       

                        // Commit is reached only when nothing above threw; the using block
                        // disposes the transaction either way.
                        t.Commit();
                    }
                }
            }
        }

        /// <summary>
        /// Worked out on every read and never stored. In Payload mode, with a dry operating mass of
        /// 40000 lb, a payload of 10000 lb and a fuel ballast of 500 lb, the result is 50500 lb.
        /// </summary>
        public ASMass ZeroFuelMass
        {
            get
            {
                // Starting value only; every branch of the switch below overwrites it.
                ASMass zeroFuelMass = ASMass.Create<Pound>(0);

                // Ballast from the fuel tank list is added in the Payload and default branches but
                // not to a given zero fuel mass; without an aircraft state it is zero.
                ASMass fuelBallast = this.AircraftState != null ? this.AircraftState.Structure.FuelTankList.TotalBallastWeight() : ASMass.Create<Pound>(0);

                // TypeId is cast to ELoadTypes, no load type counting as 1. Any value other than
                // GivenPayLoad or GivenZFM falls to the default branch, which derives the load from
                // the aircraft structure.
                switch ((ELoadTypes)(SelectedLoadType?.TypeId ?? 1))
                {
                    case ELoadTypes.Payload:

                        ASMass payload = this.PayLoad;

                        zeroFuelMass = this.DryOperatingMass + payload + fuelBallast;

                        break;

                    case ELoadTypes.ZeroFuelMass:

                        // A given zero fuel mass is returned as entered, with no dry operating
                        // mass or ballast added.
                        zeroFuelMass = this.SelectedZeroFuelMass;
                        break;

                    default:

                        // The traffic load is taken from the aircraft structure; without an
                        // aircraft state it is zero, leaving dry operating mass plus ballast.
                        ASMass trafficLoad = this.AircraftState != null ? this.AircraftState.Structure.CalculateTrafficLoad() : ASMass.Create<Pound>(0);
                        
                        zeroFuelMass = this.DryOperatingMass + trafficLoad + fuelBallast;

                        break;
                }

                return zeroFuelMass;
            }
        }

        /// <summary>
        /// No equality check here, so every assignment, even of the same value, begins and commits
        /// a transaction; no data-changed group is passed, unlike SelectedLoadType.
        /// </summary>
        public ASMass SelectedZeroFuelMass { get { return m_SelectedZeroFuelMass; } 
            set {
                using (ASPropertyAutoTransaction t = ASPropertyAutoTransaction.BeginTransaction(this, "SelectedZeroFuelMass"))
                {
               
                    this.m_SelectedZeroFuelMass = value;
               
                    t.Commit();
                }
            }
        }

        /// <summary>
        /// Read by ZeroFuelMass only while the load type is Payload; each assignment commits a
        /// transaction whether or not the value changed.
        /// </summary>
        public ASMass PayLoad { get { return m_Payload; }
            set {
                using (ASPropertyAutoTransaction t = ASPropertyAutoTransaction.BeginTransaction(this, "PayLoad"))
                {
               
                    this.m_Payload = value;
                   
                    t.Commit();
                }
            }
        }

        /// <summary>
        /// Counted as the passenger total by GetTotalSoulsOnboard when the load type is Payload or
        /// ZeroFuelMass.
        /// </summary>
        public int TotalPax { get { return m_TotalPax; }
            set {
                using(ASPropertyAutoTransaction t = ASPropertyAutoTransaction.BeginTransaction(this, "TotalPax"))
                {
                    
                    this.m_TotalPax = value;
                    
                    t.Commit();
                }
            }
        }

        /// <summary>
        /// Passengers come from TotalPax in the two given-load modes and from the passenger
        /// compartments otherwise; crew from the crew compartments is always added. With TotalPax
        /// 150 and 6 crew it returns 156. SelectedLoadType and AircraftState must both be non-null
        /// here.
        /// </summary>
        public int GetTotalSoulsOnboard()
        {
            int total = 0;
            switch ((ELoadTypes)this.SelectedLoadType.TypeId)
            {
                case ELoadTypes.Payload:
                case ELoadTypes.ZeroFuelMass:

                    total = this.TotalPax;
                    break;

                default:

                    total = this.AircraftState.Structure.PaxCompartmentList.TotalNumberOfPax();
                    break;
            }
            
            return total + AircraftState.Structure.CrewCompartmentList.NumberOfCrew();
        }

        /// <summary>
        /// Setter assigns directly with no transaction, so a change here notifies no listener; the
        /// text is appended to the item 18 that ATCItem18 builds.
        /// </summary>
        public string ATCDispatcherOtherInfoItem18
        {
            get { return m_ATCDispatcherOtherInfoItem18; }
            set
            {
                m_ATCDispatcherOtherInfoItem18 = value;
            }
        }
        
        /// <summary>
        /// Committed in the MetaData group, which handleTransactionEnded turns into
        /// MetaDataChanged.
        /// </summary>
        public IEFlightATCItem18 ATCOtherInfoItem18
        {
            get { return m_ATCOtherInfoItem18; }
            set 
            {
                using (ASPropertyAutoTransaction t = ASPropertyAutoTransaction.BeginTransaction(this, EFlightDataChangedGroups.MetaData, "ATCOtherInfoItem18"))
                {

                    this.m_ATCOtherInfoItem18 = value;

                    t.Commit();
                }
            }
        }

        /// <summary>
        /// Built on each read from ATCOtherInfoItem18, which must be non-null; the dispatcher text
        /// is appended to the object Clone returns, so the stored item is left as it is as long as
        /// Clone yields a separate instance.
        /// </summary>
        public IEFlightATCItem18 ATCItem18
        {
            get
            {
                IEFlightATCItem18 item = ATCOtherInfoItem18.Clone();

                if (!string.IsNullOrEmpty(ATCDispatcherOtherInfoItem18))
                {
                    item.Append(ATCDispatcherOtherInfoItem18);
                }

                return item;
            }
        }

        public string ATCItem18AircraftTakeoffMass
        {
            get { return m_ATCItem18AircraftTakeoffMass; }
            set
            {
                using (ASPropertyAutoTransaction t = ASPropertyAutoTransaction.BeginTransaction(this, EFlightDataChangedGroups.MetaData, "ATCItem18AircraftTakeoffMass"))
                {

                    this.m_ATCItem18AircraftTakeoffMass = value;

                    t.Commit();
                }
            }
        }

        /// <summary>
        /// Produces the field name, a slash and the upper-cased airport Name (not its Identifier);
        /// a departure named "Sample Field" gives "DEP/SAMPLE FIELD", and a missing airport gives
        /// an empty string.
        /// </summary>
        public string ATCItem18DepString
        {
            get
            {
                if (DepartureAirport == null)
                {
                    return "";
                }
                return string.Format("{0}/{1}", Item18Fields.DEP.ToString(),
                    this.DepartureAirport.Name.ToUpperInvariant());
            }
        }

        /// <summary>
        /// Same shape as the departure string, with the DEST field and the destination airport's
        /// Name.
        /// </summary>
        public string ATCItem18DestString
        {
            get
            {
                if (DestinationAirport == null)
                {
                    return "";
                }
                return string.Format("{0}/{1}", Item18Fields.DEST.ToString(),
                    this.DestinationAirport.Name.ToUpperInvariant());
            }
        }

        /// <summary>
        /// The three fuel prices are plain auto-properties: setting them opens no transaction and
        /// raises no change event.
        /// </summary>
        public ASMoney FuelCostPerGallon { get; set; }

        public ASMoney FuelCostPerLiter { get; set; }

        public ASMoney FuelCostPerLbs { get; set; }

        public IEATCTypeOfFlight ATCTypeOfFlight
        {
            get
            {
                return this.m_ATCTypeOfFlight;
            }
            set
            {
                using (ASPropertyAutoTransaction t = ASPropertyAutoTransaction.BeginTransaction(this, "ATCTypeOfFlight"))
                {

                    this.m_ATCTypeOfFlight = value;

                    t.Commit();
                }
            }
        }

        /// <summary>
        /// Because the property is interface-typed, == compares references: assigning null over
        /// null or the same instance returns early with no transaction, and only a different
        /// instance is committed in the MetaData group.
        /// </summary>
        public IRADFLLimit RADFlightLevelLimit
        {
            get { return this.m_RADFlightLevelLimit; }
            set
            {
                if (m_RADFlightLevelLimit == null && value == null) return;
                if (this.m_RADFlightLevelLimit == value) return;

                using (ASPropertyAutoTransaction t =
                     ASPropertyAutoTransaction.BeginTransaction(this, EFlightDataChangedGroups.MetaData,
                         "RADFlightLevelLimit"))
                {

                    this.m_RADFlightLevelLimit = value;

                    t.Commit();
                }
            }
        }

        /// <summary>
        /// Same skip-on-same-reference rule as RADFlightLevelLimit, for the first alternate.
        /// </summary>
        public IRADFLLimit Alt1RADFlightLevelLimit
        {
            get { return this.m_Alt1RADFlightLevelLimit; }
            set
            {
                if (m_Alt1RADFlightLevelLimit == null && value == null) return;
                if (this.m_Alt1RADFlightLevelLimit == value) return;

                using (ASPropertyAutoTransaction t =
                     ASPropertyAutoTransaction.BeginTransaction(this, EFlightDataChangedGroups.MetaData,
                         "Alt1RADFlightLevelLimit"))
                {

                    this.m_Alt1RADFlightLevelLimit = value;

                    t.Commit();
                }
            }
        }

        /// <summary>
        /// Same skip-on-same-reference rule as RADFlightLevelLimit, for the second alternate.
        /// </summary>
        public IRADFLLimit Alt2RADFlightLevelLimit
        {
            get { return this.m_Alt2RADFlightLevelLimit; }
            set
            {
                if (m_Alt2RADFlightLevelLimit == null && value == null) return;
                if (this.m_Alt2RADFlightLevelLimit == value) return;

                using (ASPropertyAutoTransaction t =
                     ASPropertyAutoTransaction.BeginTransaction(this, EFlightDataChangedGroups.MetaData,
                         "Alt2RADFlightLevelLimit"))
                {

                    this.m_Alt2RADFlightLevelLimit = value;

                    t.Commit();
                }
            }
        }

        /// <summary>
        /// Plain auto-properties: setting either one raises no change event.
        /// </summary>
        public IAFTNAddressesCollection UserSpecifiedAFTNAdresses { get; set; }

        public IENextLegFlightSpecification NextLegSpecification { get; set; }

        /// <summary>
        /// Committed in the MetaData group on every assignment, with no check that the value
        /// changed.
        /// </summary>
        public int CrewBriefingId
        {
            get { return m_CrewBriefingId; }
            set
            {
                using (ASPropertyAutoTransaction t =
                    ASPropertyAutoTransaction.BeginTransaction(this, EFlightDataChangedGroups.MetaData, "CrewBriefingId"))
                {

                    this.m_CrewBriefingId = value;

                    t.Commit();
                }
            }
        }

        /// <summary>
        /// Write-only, and the assigned value is ignored: its only effect is to begin and commit a
        /// transaction in the default group, reaching whatever listeners that commit reaches.
        /// </summary>
        public int DummyForceRecalculateValue
        {
            set
            {
                using (ASPropertyAutoTransaction t = ASPropertyAutoTransaction.BeginTransaction(this, ASDataChangedGroup.DefaultGroup, "DummyForceRecalculateValue"))
                {
                   
                    t.Commit();
                }
            }
        }

        /// <summary>
        /// Plain auto-properties with no transaction, so signature changes raise no change event.
        /// </summary>
        public ESignatureSignoffMethodType SignatureSignoffMethod { get; set; }

        public string SignatureAsBase64 { get; set; }

        #endregion

        #region events

        public event EventHandler FlightSpecificationChanged;

        public event EventHandler RouteChanged;
        
        public event EventHandler MetaDataChanged;
        
        public event EventHandler AircraftChanged;

        /// <summary>
        /// The transaction's arguments are passed on as the event's EventArgs, so subscribers can
        /// cast them back to ASTransactionEndedEventArgs; with no subscribers this does nothing.
        /// </summary>
        public void raiseFlightSpecChanged(ASTransactionEndedEventArgs args)
        {
            FlightSpecificationChanged?.Invoke(this, args);
        }

        public void RaiseRouteChanged()
        {
            RouteChanged?.Invoke(this, EventArgs.Empty);
        }

        public void RaiseMetaDataChanged()
        {
            MetaDataChanged?.Invoke(this, EventArgs.Empty);
        }

        public void RaiseAircraftChanged()
        {
            AircraftChanged?.Invoke(this, EventArgs.Empty);
        }

        #endregion

        #region Validation

        /// <summary>
        /// Stops at the first property that reports an error. It does not run the local-flight
        /// route check that GetValidationError() adds, so a local flight without a route can be
        /// IsValid yet still get an error from GetValidationError().
        /// </summary>
        public bool IsValid
        {
            get
            {
                foreach (string propertyName in ValidatedProperties)
                {
                    if (GetValidationError(propertyName) != null)
                        return false;
                }

                return true;
            }
        }

        /// <summary>
        /// True when ValidateLocalFlightMissingRoute finds no problem, which includes every
        /// non-local flight.
        /// </summary>
        public bool IsLocalFlightValid
        {
            get
            {
                if (this.ValidateLocalFlightMissingRoute() != null)
                    return false;
                return true;
            }
        }

        /// <summary>
        /// Plain stored flag with no validation of its own and no transaction; whatever sets it
        /// decides its meaning.
        /// </summary>
        public bool IsFMSProviderValid
        {
            get { return this.m_IsFMSProviderValid; }
            set { this.m_IsFMSProviderValid = value; }
        }

        /// <summary>
        /// A flight counts as local when its departure and destination airports compare equal with
        /// ==.
        /// </summary>
        public bool IsLocalFlight
        {
            get
            {
                if (this.DepartureAirport == this.DestinationAirport)
                    return true;
                return false;
            }
        }

        /// <summary>
        /// A null route and a direct route both count as having no route.
        /// </summary>
        public bool HasRoute
        {
            get
            {
                if (this.FlightRoute == null || this.FlightRoute.IsDirectRoute)
                    return false;
                return true;
            }
        }

        /// <summary>
        /// Returns the first error in ValidatedProperties order, then the local-flight route error.
        /// With no error found, it returns null after at least one property has been checked, but
        /// string.Empty if ValidatedProperties is empty.
        /// </summary>
        public string GetValidationError()
        {
            string error = string.Empty;
            foreach (string propertyName in ValidatedProperties)
            {
                error = this.GetValidationError(propertyName);
                if (error != null)
                    return error;
            }

            if (this.IsLocalFlight && !this.HasRoute)
                return this.ValidateLocalFlightMissingRoute();

            return error;
        }

        /// <summary>
        /// Names outside ValidatedProperties return null at once. A listed name that matches no
        /// case below also yields null, so the case labels must match the array spelling, such as
        /// "Flightlevel" and "FLTNumber".
        /// </summary>
        public string GetValidationError(string propertyName)
        {
            if (Array.IndexOf(ValidatedProperties, propertyName) < 0)
                return null;

            string error = null;

            switch (propertyName)
            {
                case "DepartureTime": error = this.ValidateDepartureTime();
                    break;

                case "Aircraft": error = this.ValidateAircraft();
                    break;

                case "DepartureAirport": error = this.ValidateDepartureAirport();
                    break;

                case "DestinationAirport": error = this.ValidateDestinationAirport();
                    break;

                case "Flightlevel": error = this.ValidateFlightlevel();
                    break;

                case "FLTNumber": error = this.ValidateFLTNumber();
                    break;
            }

            return error;
        }

        private string ValidateDepartureTime()
        {
            // DateTime.MinValue, the default of an unset DateTime, is the only value treated as a
            // missing date of flight.
            if (!IsDateGreaterThanMinDate(this.DepartureTime))
                return Strings.Flight_Error_MissingDOF;
            return null;
        }

        private string ValidateAircraft()
        {

            // A missing aircraft is reported before any other aircraft check.
            if (IsAircraftMissing(this.Aircraft))
                return Strings.Flight_Error_MissingAircraft;

            if (!IsAircraftValid(this.Aircraft))
                return Strings.Flight_Error_AircraftIsInvalid;

            // Only EFBOAircraft instances get this check; a true air speed of zero or below is
            // rejected with a literal message instead of a resource string.
            if(this.Aircraft is EFBOAircraft && (this.Aircraft as EFBOAircraft).TrueAirSpeed <= 0)
                return "FBO aircraft must have true air speed higher than 0";



            return null;
        }

        private string ValidateDepartureAirport()
        {
            if (this.DepartureAirport == null)
                return Strings.Flight_Error_MissingADEP;

            // An identifier that is null, empty or only whitespace gives the same message as a
            // missing airport.
            if (IsStringMissing(this.DepartureAirport.Identifier))
                return Strings.Flight_Error_MissingADEP;

            return null;
        }

        private string ValidateDestinationAirport()
        {
            if (this.DestinationAirport == null)
                return Strings.Flight_Error_MissingDEST;

            // Same rule as the departure airport: a blank or whitespace identifier counts as a
            // missing destination.
            if (IsStringMissing(this.DestinationAirport.Identifier))
                return Strings.Flight_Error_MissingDEST;

            return null;
        }

        private string ValidateFlightlevel()
        {
            // The general range of 1 to 998 is checked before the aircraft limit, so a level
            // outside it always gets the general message.
            if (IsFlightlevelOutOfRange(this.Flightlevel))
                return Strings.Flight_Error_FlightlevelOutOfRange;

            if (IsFlightlevelOutOfACRange(this.Flightlevel, this.AircraftState))
                return Strings.Flight_Error_ACFlightlevelOutOfRange;

            return null;
        }

        private string ValidateFLTNumber()
        {
            // A null or empty flight number passes; otherwise it may have at most 7 characters,
            // all of them letters or digits.
            if (!String.IsNullOrEmpty(this.FLTNumber))
            {
                if (FLTNumber.Length > 7)
                    return Strings.Flight_Error_FLTNumerTooLong;

                if (DoesFLTNumberContainInvalidCharacters(FLTNumber))
                    return Strings.Flight_Error_FLTNumerContainsInvalidCharacters;
            }

            return null;
        }

        /// <summary>
        /// Public so IsLocalFlightValid and GetValidationError can share it; it returns an error
        /// only for a local flight that has no route.
        /// </summary>
        public string ValidateLocalFlightMissingRoute()
        {
            if (this.IsLocalFlight && !this.HasRoute)
                return Strings.Flight_Error_LocalFlight_MissingRoute;

            return null;
        }

        /// <summary>
        /// Letters are upper-cased first, so lowercase letters pass. A character below '0' or above
        /// 'Z' fails, as does one between '9' and 'A', i.e. ':' through '@'. "AB12-3" fails on '-',
        /// which lies below '0'. The loop keeps going after a hit, but result never returns to
        /// false.
        /// </summary>
        private bool DoesFLTNumberContainInvalidCharacters(string fltNumber)
        {
            bool result = false;
            foreach (char c in fltNumber.ToUpper().ToCharArray())
            {
                if (c < '0' || c > 'Z')
                    result = true;
                else if (c > '9' && c < 'A')
                    result = true;
            }

            return result;
        }


        /// <summary>
        /// Valid levels are 1 to 998: 350 passes, while 0, negatives and 999 are out of range.
        /// </summary>
        public static bool IsFlightlevelOutOfRange(int value)
        {
            if (value <= 0)
                return true;

            if (value >= 999)
                return true;

            return false;
        }

        /// <summary>
        /// Uses the EAircraftState cast, so an aircraft state of another type reaches the aircraft
        /// check as null and the level is judged invalid.
        /// </summary>
        public bool IsValidFlightLevel(int flightLevel)
        {
            return !IsFlightlevelOutOfRange(flightLevel) && !IsFlightlevelOutOfACRange(flightLevel, this.aircraftState);
        }

        /// <summary>
        /// Missing state, aircraft or type counts as out of range. If the type has a
        /// MaxFlightLevel, its BaseValue truncated to int is the limit; otherwise the theoretical
        /// maximum from the current cruise profile's weight limits is used, and a missing profile,
        /// limits or result counts as out of range. Only a level above the limit fails: with a
        /// limit of 410, level 410 passes and 411 fails.
        /// </summary>
        public static bool IsFlightlevelOutOfACRange(int flightLevel, IEAircraftState acState)
        {
          if(acState == null || acState.Aircraft == null || acState.Aircraft.Type == null)
               return true;

            // The cast result is read only in the branch where the type has no MaxFlightLevel.
            EAircraftState EAircraftState = acState as EAircraftState;
               
            
            if (acState.Aircraft.Type.MaxFlightLevel == null)
            {
                if (EAircraftState.CurrentCruiseProfile == null || EAircraftState.CurrentCruiseProfile.WeightLimits == null)
                    return true;

               ASFlightLevel theoreticalFL = EAircraftState.CurrentCruiseProfile.WeightLimits.GetTheoreticalMaxFlightLevel();
               if (theoreticalFL == null)
                  return true;

               if (flightLevel > (int)theoreticalFL.BaseValue)
                  return true;

               return false;
            }
            else
            {
               
               if (flightLevel > (int)acState.Aircraft.Type.MaxFlightLevel.BaseValue)
                  return true;
            }

         
               return false;
        }

        /// <summary>
        /// Null, empty and whitespace-only strings all count as missing.
        /// </summary>
        private static bool IsStringMissing(string value)
        {
            if (String.IsNullOrEmpty(value))
                return true;

            if (value.Trim() == String.Empty)
                return true;

            return false;
        }

        private static bool IsAircraftMissing(IEAircraft value)
        {
            return value == null;
        }

        private static bool IsAircraftValid(IEAircraft value)
        {
            return true;
        }

        /// <summary>
        /// Since no DateTime is below MinValue, only MinValue itself fails.
        /// </summary>
        private static bool IsDateGreaterThanMinDate(DateTime date)
        {
            if (date <= DateTime.MinValue)
                return false;

            return true;
        }

        /// <summary>
        /// Data binding that reads IDataErrorInfo gets no object-level error and a per-property
        /// message from GetValidationError, null meaning valid.
        /// </summary>
        string IDataErrorInfo.Error { get { return null; } }

        string IDataErrorInfo.this[string propertyName] { get { return this.GetValidationError(propertyName); } } 
        #endregion

        /// <summary>
        /// Null whenever AircraftState is null or is some other IEAircraftState implementation.
        /// </summary>
        protected EAircraftState aircraftState
        {
            get
            {
                return AircraftState as EAircraftState;
            }
        }

        /// <summary>
        /// Like the two flags after it, this one begins a transaction only when the value actually
        /// changes.
        /// </summary>
        public bool UseSpecifiedATCRoutingForFiling
        {
            get
            {
                return m_UseSpecifiedATCRoutingForFiling;
            }

            set
            {
                if (this.m_UseSpecifiedATCRoutingForFiling != value)
                {
                    using (ASPropertyAutoTransaction t = ASPropertyAutoTransaction.BeginTransaction(this, "UseSpecifiedATCRoutingForFiling"))
                    {

                        this.m_UseSpecifiedATCRoutingForFiling = value;
                        t.Commit();
                    }
                }

            }
        }

        public bool DisableETOPS_E_ENT_E_EXT
        {
            get
            {
                return m_DisableETOPS_E_ENT_E_EXT;
            }

            set
            {
                if (this.m_DisableETOPS_E_ENT_E_EXT != value)
                {
                    using (ASPropertyAutoTransaction t = ASPropertyAutoTransaction.BeginTransaction(this, "DisableETOPS_E_ENT_E_EXT"))
                    {

                        this.m_DisableETOPS_E_ENT_E_EXT = value;
                        t.Commit();
                    }
                }
            }
        }

        public bool DisableETPPoints
        {
            get
            {
                return m_DisableETPPoints;
            }

            set
            {
                if (this.m_DisableETPPoints != value)
                {
                    using (ASPropertyAutoTransaction t = ASPropertyAutoTransaction.BeginTransaction(this, "DisableETPPoints"))
                    {

                        this.m_DisableETPPoints = value;
                        t.Commit();
                    }
                }
            }
        }

        /// <summary>
        /// Committed in the AircraftData group on every assignment, which handleTransactionEnded
        /// turns into AircraftChanged.
        /// </summary>
        public bool ShouldAlternate2BeUsedAsInfoOnly
        {
            get
            {
                return m_ShouldAlternate2BeUsedAsInfoOnly;
            }

            set
            {
                using (ASPropertyAutoTransaction t = ASPropertyAutoTransaction.BeginTransaction(this, EFlightDataChangedGroups.AircraftData, "ShouldAlternate2BeUsedAsInfoOnly"))
                {

                    this.m_ShouldAlternate2BeUsedAsInfoOnly = value;
                    t.Commit();
                }
            }
        }

        /// <summary>
        /// Same AircraftData grouping as the alternate flag above, with no check that the value
        /// changed.
        /// </summary>
        public bool ShouldUseIsolatedAerodromeProcedure
        {
            get
            {
                return m_ShouldUseIsolatedAerodromeProcedure;
            }
            set
            {
                using (ASPropertyAutoTransaction t = ASPropertyAutoTransaction.BeginTransaction(this, EFlightDataChangedGroups.AircraftData, "ShouldUseIsolatedAerodromeProcedure"))
                {

                    this.m_ShouldUseIsolatedAerodromeProcedure = value;
                    t.Commit();
                }
            }
        }

        /// <summary>
        /// Hands out the PropertyChanged delegate itself so other code can invoke it; it is null
        /// while no one is subscribed.
        /// </summary>
        public PropertyChangedEventHandler GetPropertyEventHandler()
        {
            return PropertyChanged;
        }

        /// <summary>
        /// The handler is removed from the old controller before the swap so that a replaced
        /// controller stops driving this object. The aircraft state gets the new controller only
        /// when it is non-null, while each sub-specification is given the value even when it is
        /// null. Objects assigned after this setter runs do not receive the controller from it.
        /// </summary>
        public ITransactionController TransactionController
        {
            get => m_subject;
            set
            {
                if (m_subject != null)
                {
                    m_subject.TransactionEnded -= handleTransactionEnded;
                }
                m_subject = value;
                if (m_subject != null)
                {
                    m_subject.TransactionEnded += handleTransactionEnded;
                    if (m_AircraftState != null)
                    {
                        m_AircraftState.TransactionController = value;
                    }
                }
                if (this.SIDSTARCalculationOptions != null)
                {
                    (this.SIDSTARCalculationOptions as ESIDSTARCalculationSpecification).TransactionController = value;
                }
                if (FlightLevelOptimizationSpecification != null)
                {
                    FlightLevelOptimizationSpecification.TransactionController = value;
                }
                if (this.ReserveFuelSpecification != null)
                {
                    ReserveFuelSpecification.TransactionController = value;
                }
                if (this.HoldingFuelSpecification != null)
                {
                    HoldingFuelSpecification.TransactionController = value;
                }
                if (this.TaxiSpecification != null)
                {
                    TaxiSpecification.TransactionController = value;
                }
            }

        }

        public bool IsFlightBelowGridMora { get; set; }
        public string GridMoraWarning { get; set; }

        #region private methods

        /// <summary>
        /// FlightSpecificationChanged always fires first with the full arguments. Each group event
        /// then fires at most once per transaction: two Route changes and one MetaData change give
        /// one RouteChanged and one MetaDataChanged. Groups other than these three reach only the
        /// general event.
        /// </summary>
        private void handleTransactionEnded(
            object sender,
            ASTransactionEndedEventArgs args)
        {
            this.raiseFlightSpecChanged(args);
                        
            bool routeHandled = false;
            bool metaDataHandled = false;
            bool airplaneDataHandled = false;

            foreach (ASDataChangedEventArgs e in args.EventArgs)
            {
                if (!routeHandled && e.DataChangedGroup == EFlightDataChangedGroups.Route)
                {
                    this.RaiseRouteChanged();
                    routeHandled = true;
                }
                else if (!airplaneDataHandled && e.DataChangedGroup == EFlightDataChangedGroups.AircraftData)
                {
                    this.RaiseAircraftChanged();
                    airplaneDataHandled = true;
                }
                else if (!metaDataHandled && e.DataChangedGroup == EFlightDataChangedGroups.MetaData)
                {
                    this.RaiseMetaDataChanged();
                    metaDataHandled = true;
                }
            }

        }

        /// <summary>
        /// Does nothing unless both FlightRules and Aircraft are set; otherwise it copies the
        /// aircraft's cruise speed at the current flight level, and the level itself, into the
        /// flight rules.
        /// </summary>
        public void UpdateFlightRules()
        {
            if (FlightRules == null || this.Aircraft == null)
                return;

            this.FlightRules.Speed = this.Aircraft.GetCruiseSpeed(this.Flightlevel);
            this.FlightRules.Flightlevel = this.Flightlevel;
        }

        #endregion private methods

    }
}
