/*
 * Wraps one flight as a grid row: plain properties hold the flight's data, and computed properties
 * such as TotalLoad, CMD/COP, AllowCargoOffloadMaxValueText and the route optimization flags
 * derive display values from them or from the parent FlightListViewModel. Notification items are
 * kept in a dictionary keyed by their concrete type and exposed as up to five fixed slots,
 * NotificationItem1 to NotificationItem5, which the grid binds to. FlightSpecificationChanged is
 * the entry point for updates from a flight specification: it maps changed specification property
 * names through m_NotifyChangePropertyList and either handles them specially (AutoManual,
 * CrewBriefingId) or copies the value across by reflection. Every change that the grid must see is
 * pushed out through RaisePropertyChanged, so derived properties are re-read only when their names
 * are raised explicitly.
 */
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ServiceInterfaces.Entity;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Foundation.ASWebServices.PPSToCrewBriefingServiceReference;
using SelnoTix.FlightList.RouteOptimization;
using SelnoTix.Utilities.ASDesignPatterns.TransactionControl;
using SelnoTix.Utility.ASUnits.ASMass;
using ASInterfaces.UserInterfaces;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Reflection;
using System.Text;

namespace SelnoTix.FlightList
{
    /// <summary>
    /// The (view model) item that contains all data that needs to be presented in the flightlist grid
    /// </summary>
    public class FlightItem : INotifyPropertyChanged
    {
        #region "Fields"
        /// <summary>
        /// Backing value for TotalLoad; it is only returned when LastCargoValue is null or zero.
        /// </summary>
        private ASMass m_TotalLoad = null;
        private string m_AutoMan = string.Empty;
        /// <summary>
        /// Maps flight specification property names (keys, matched case-sensitively) to the
        /// FlightItem property names that receive their values; built by
        /// initializeNotifyChangePropertyList during construction.
        /// </summary>
        private Dictionary<string, string> m_NotifyChangePropertyList;

        private RouteOptimizationStatusCode m_RouteOptimizationStatus;
        private RouteOptimizationResultCode m_RouteOptimizationResult;
        private RouteOptimizationTrigger m_RouteOptimizationTrigger;
        /// <summary>
        /// Parent view model that decides what counts as an improvement or a notification-worthy
        /// result; the route optimization flags and the CrewBriefingId handling call into it, so it
        /// must be non-null when they are evaluated.
        /// </summary>
        private FlightListViewModel m_ParentViewModel;
        private IEnumerable<RouteOptimizationKPIValue> m_RouteOptimizationKpiValues;
        private string m_RouteOptimizationAtcRoute;
        #endregion
        #region "Properties"
        /// <summary>
        /// Set once in the constructor; an empty Guid passed in is replaced by a fresh one, so
        /// every item has a non-empty Gufi.
        /// </summary>
        public Guid Gufi { get; private set; }

        public LegacyFlightListItem LegacyItem { get; set; }

        /// <summary>
        /// Used when the item is a draft flight to store a copy of the flight spec used to create the item fully. Needed for e.g CMD and COP
        /// </summary>
        public EDTOFlightSpecification AttachedDTOFlightSpec { get; set; }

        /// <summary>
        /// Used for filtering Draft Flight Status under GridView
        /// </summary>
        public string DraftFlightStatus { get; set; }

        /// <summary>
        /// Used for filtering Draft Flight Notes under GridView
        /// </summary>
        public string DraftFlightNotes { get; set; }

        /// <summary>
        /// This image is to be drawn beside "DraftFlightStatus" in GridView
        /// </summary>
        public System.Windows.Media.ImageSource DraftFlightStatusImg { get; set; }

        public string Source { get; set; }

        public string PPSName { get; set; }

        public IUser User { get; set; }

        public DateTime STD { get; set; }

        /// <summary>
        /// Derived from STD and read-only, so it raises no change event of its own; an STD at 14:30
        /// on some day yields that day at 00:00 here and 14:30 from STDTimeOfDay.
        /// </summary>
        public DateTime STDDate
        {
            get { return STD.Date; }
        }
        public TimeSpan STDTimeOfDay
        {
            get { return STD.TimeOfDay; }
        }

        public DateTime STA { get; set; }

        public string Ident { get; set; }

        public string CommercialFlightNumber { get; set; }

        public string URFMilitaryId { get; set; }

        public string URFId { get; set; }

        public string ACFT { get; set; }

        public string Adep { get; set; }

        public string Dest { get; set; }

        public string ALT1 { get; set; }

        public string ALT2 { get; set; }

        public string DALT { get; set; }

        /// <summary>
        /// This variable is used when adding the draft flight to the flightlist view. We must therefore only return the 
        /// abreviations in the "Source" property is equal to Draft flight, otherwise both the abreviations and the according 
        /// values will be shown.
        /// </summary>
        public string CMD
        {
            get
            {
                // Draft flights read from AttachedDTOFlightSpec, every other source from
                // LegacyItem, so whichever object the Source selects must be set before the grid
                // reads this value.
                return Source == Strings.FlightListView_TypeFilterDescriptor_DraftFlight
                     ? AttachedDTOFlightSpec.CMD
                     : LegacyItem.CMD;
            }
        }

        public string COP
        {
            get
            {
                // Same source selection as CMD: draft flights use AttachedDTOFlightSpec, all
                // others LegacyItem.
                return Source == Strings.FlightListView_TypeFilterDescriptor_DraftFlight
                    ? AttachedDTOFlightSpec.COP
                    : LegacyItem.COP;
            }
        }
        public string ATCRoute { get; set; }

        public string RouteName { get; set; }

        public string RouteKey { get; set; }


        public int TotalPax { get; set; }

        public string LoadTypeName { get; set; }

        /// <summary>
        /// The setter only stores m_TotalLoad, so after setting a value the getter can still return
        /// LastCargoValue instead.
        /// </summary>
        public ASMass TotalLoad
        {
            get
            {
                // A non-null, non-zero LastCargoValue takes precedence over the stored total load.
                if (LastCargoValue != null && !LastCargoValue.IsZero())
                {
                    return LastCargoValue;
                }
                else
                {
                    return m_TotalLoad;
                }
            }

            set { m_TotalLoad = value; }
        }



        public ASMass ZeroFuelMass { get; set; }

        public ASMass LastCargoValue { get; set; }

        public string FlightLevel { get; set; }
        #region "AMEXSY properties"
        public bool IsUploadedToAmexsy { get; set; }
        public bool IsCBRouteKeyDifferentFromAMEXSYRouteKey { get; set; }
        public System.Windows.Media.ImageSource AMEXSYImage { get; set; }
        public System.Windows.Media.ImageSource CBImage { get; set; }
        public string AMEXSYStatusText { get; set; }
        public string CBStatusText { get; set; }
        #endregion
        public string FlightLogId { get; set; }

        public IMassUnit MassUnit { get; set; }

        public FuelLoadPolicyType FuelPolicyType { get; set; }

        public ASMass FuelPolicyValue { get; set; }

        public ASMass ActualFuel { get; set; }

        public ASMass CompanyFuel { get; set; }

        public string SchFlightGuid { get; set; }

        public string ATCId { get; set; }

        public string AcftCruiseProfileName { get; set; }

        public string AcftConfigurationName { get; set; }

        public bool AllowCargoOffload { get; set; }

        public bool HasFlightBeenRecalculated { get; set; }

        public string RecalcTime { get; set; }

        public int CrewBriefingId { get; set; }

        public string AllowCargoOffloadMaxValueText
        {
            get
            {
                // Builds a bracketed suffix with a leading space: a non-zero LastCargoValue plus
                // AllowCargoOffload gives " (Max Value - Allow offload: True)", only the offload
                // flag gives " (Allow offload: True)", and neither gives an empty string.
                string resultText = "";
                if (LastCargoValue != null && !LastCargoValue.IsZero())
                {
                    resultText = "Max Value";
                }

                if (AllowCargoOffload)
                {
                    if (string.IsNullOrEmpty(resultText))
                    {
                        resultText = "Allow offload: True";
                    }
                    else
                    {
                        resultText += " - Allow offload: True";
                    }
                }
                // Brackets are added only when there is text, so the empty case stays empty rather
                // than "()".
                if(!String.IsNullOrEmpty(resultText)) { 
                    resultText = " (" + resultText + ")";
                }
                return resultText;
            }
            
        }

        public string AutoMan
        {
            get { return m_AutoMan; }
            set
            {
                m_AutoMan = value;
                // Raised so the grid refreshes when ChangeAutoMan pushes a new value from the
                // flight specification.
                RaisePropertyChanged("AutoMan");
            }
        }

        private static bool UseNewWebservice(ASInterfaces.UserInterfaces.IUser user)
        {
            try
            {
               // Read from the configuration for the given user each time IsAutoManChangeable is
               // evaluated.
               return ConfigurationUtilities.ConfigurationHelper.GetConfiguration(user).Features.UseNewWebserviceBool;
            }
            catch(Exception)
            {
                // Any failure while reading the configuration is treated as the feature being off,
                // which leaves AutoMan changeable.
                return false;
            }
            
        }

        public bool IsAutoManChangeable
        {
            get
            {
                bool isChangeable = true;
                // Only scheduled flights with the new webservice feature enabled are locked; every
                // other source, and any configuration error, yields true.
                if (Source == Strings.FlightListView_TypeFilter_TypeName_ScheduledFlights && UseNewWebservice(this.User))
                {
                    isChangeable = false;
                }
                return isChangeable;
            }
        }

        /// <summary>
        /// Inverse of IsAutoManChangeable.
        /// </summary>
        public bool IsAutoManNotChangeable { get { return !IsAutoManChangeable; } }

        public string SIDId { get; set; }

        public string STARId { get; set; }


        #region"RouteOptimization"
        /// <summary>
        /// Chooses between the two label texts using HasRouteOptimizationImprovedResult; this value
        /// is also raised by name from RaiseAllRouteOptimizationPropertyChanged.
        /// </summary>
        public string RouteOptimizationAvailableLabelText
        {
            get
            {
                if (this.HasRouteOptimizationImprovedResult)
                {
                    return Strings.FlightListView_RouteOptimizationAvaliable;
                }
                else
                {
                    return Strings.FlightListView_RouteOptimizationInsignificantImprovement;
                }
            }
        }

        public bool HasRouteOptimizationImprovedResult
        {
            // False when there is no result; otherwise the parent view model judges the result Id.
            get { return !(RouteOptimizationResult == null) && m_ParentViewModel.IsRouteOptimizationImprovement(RouteOptimizationResult.Id); }
        }



        public bool IsRouteOptimizationAvailable
        {
            // Needs both a status and a result; the parent view model then decides from their two
            // Ids whether a notification is shown.
            get { return !(RouteOptimizationStatus == null || RouteOptimizationResult == null) && m_ParentViewModel.ShouldShowRouteOptimizationNotification(RouteOptimizationStatus.Id, RouteOptimizationResult.Id); }
        }

        public bool IsMinorRouteOptimization
        {
            // False without a result; otherwise the parent view model decides from the result Id
            // whether the improvement counts as insignificant.
            get { return !(RouteOptimizationResult == null) && m_ParentViewModel.IsRouteOptimizationInsignificantImprovement(RouteOptimizationResult.Id); }
        }

        public RouteOptimizationStatusCode RouteOptimizationStatus
        {
            get { return m_RouteOptimizationStatus; }
            set
            {
                m_RouteOptimizationStatus = value;
                // The flags and label above are computed and have no setters, so they are
                // refreshed by raising their names whenever status, result or trigger changes.
                RaiseAllRouteOptimizationPropertyChanged();
            }
        }

        public RouteOptimizationResultCode RouteOptimizationResult
        {
            get { return m_RouteOptimizationResult; }
            set
            {
                m_RouteOptimizationResult = value;
                RaiseAllRouteOptimizationPropertyChanged();
            }
        }

        public RouteOptimizationTrigger RouteOptimizationTrigger
        {
            get { return m_RouteOptimizationTrigger; }
            set
            {
                m_RouteOptimizationTrigger = value;
                RaiseAllRouteOptimizationPropertyChanged();
            }
        }

        /// <summary>
        /// The names raised here must match the property names exactly;
        /// RouteOptimizationKPIValuesAsString is not in this list and is raised by its own setter
        /// and by ClearRouteOptimizationData instead.
        /// </summary>
        public void RaiseAllRouteOptimizationPropertyChanged()
        {
            RaisePropertyChanged("RouteOptimizationTrigger");
            RaisePropertyChanged("RouteOptimizationStatus");
            RaisePropertyChanged("RouteOptimizationResult");
            RaisePropertyChanged("IsRouteOptimizationAvailable");
            RaisePropertyChanged("IsMinorRouteOptimization");
            RaisePropertyChanged("HasRouteOptimizationImprovedResult");
            RaisePropertyChanged("RouteOptimizationAvailableLabelText");
            RaisePropertyChanged("RouteOptimizationATCRoute");
        }
        #endregion
        #region"NotificationItems"
        /// <summary>
        /// Slot properties map onto positions 0 to 4 of the notification dictionary; an item stored
        /// beyond the fifth is counted by NumberOfNotificationItems but has no slot.
        /// </summary>
        public FlightListNotificationItem NotificationItem1
        {
            get { return GetNotificationItem(0); }
        }

        public FlightListNotificationItem NotificationItem2
        {
            get
            {
                return GetNotificationItem(1);
            }
        }

        public FlightListNotificationItem NotificationItem3
        {
            get { return GetNotificationItem(2); }
        }

        public FlightListNotificationItem NotificationItem4
        {
            get
            {
                return GetNotificationItem(3);
            }
        }

        public FlightListNotificationItem NotificationItem5
        {
            get { return GetNotificationItem(4); }
        }

        /// <summary>
        /// Returns null when no item exists at that position, so an empty slot binds to null.
        /// </summary>
        private FlightListNotificationItem GetNotificationItem(int index)
        {
            Type key = GetKeyFromIndex(NotificationItems, index);
            if (key == null)
                return null;
            return NotificationItems[key];
        }

        /// <summary>
        /// Walks the dictionary keys in enumeration order to find the key at the given position,
        /// which makes each lookup linear in the number of items.
        /// </summary>
        private Type GetKeyFromIndex(Dictionary<Type,FlightListNotificationItem> dictionary, int index)
        {
            if (dictionary == null)
            {
                return null;
            }
            // With 2 items, index 1 passes this check while index 2 returns null before the loop
            // runs.
            if (!(dictionary.Count > index))
            {
                return null;
            }
            int i = 0;
            foreach(var key in dictionary.Keys)
            {
                if (i == index)
                {
                    return key;
                }
                i++;
            }
            return null;
        }

        /// <summary>
        /// Zero when the dictionary has not been created.
        /// </summary>
        public int NumberOfNotificationItems
        {
            get
            {
                if (NotificationItems == null)
                {
                    return 0;
                }
                return NotificationItems.Count;
            }
        }

        /// <summary>
        /// At most one item per concrete notification type, because the item's type is the key;
        /// created in the constructor.
        /// </summary>
        private Dictionary<Type, FlightListNotificationItem> NotificationItems { get; set; }
        #endregion



        public IEnumerable<RouteOptimizationKPIValue> RouteOptimizationKPIValues
        {
            get { return m_RouteOptimizationKpiValues; }
            set
            {
                m_RouteOptimizationKpiValues = value;
                RaisePropertyChanged("RouteOptimizationKPIValuesAsString");
            }
        }

        /// <summary>
        /// Formats the KPI values as one bracketed string: the primary value chosen by the trigger
        /// comes first, followed by " - additional values: " and the others separated by ", ". For
        /// example, trigger Id 2 selects KPI Id 4 as primary, and values with Ids 1, 4 and 7 give
        /// "(primary 4 - additional values: 7, 1)" with each item formatted by its converter.
        /// </summary>
        public string RouteOptimizationKPIValuesAsString
        {
            get
            {
                if (RouteOptimizationKPIValues == null)
                {
                    return string.Empty;
                }


                var sb = new StringBuilder();
                int primaryKPIValueId = 0;

                if (RouteOptimizationTrigger != null)
                {
                    // Without a trigger the primary Id stays 0, so only a KPI whose type Id is 0
                    // could be treated as primary.
                    primaryKPIValueId = GetPrimaryKPIValueIdFromTrigger(RouteOptimizationTrigger);
                }
                    

                //primary KPI value
                var primaryKPIValue = RouteOptimizationKPIValues.FirstOrDefault(
                                        k => k.KPIType.Id == primaryKPIValueId);

                // When no KPI matches the primary Id, no primary text and no separator are written
                // and the list starts directly with the additional values.
                if (primaryKPIValue != null)
                {
                    var primaryValueFormatter = KPIValueFormatConverter.CreateFormatConverter(primaryKPIValue.KPIType);
                    sb.Append(primaryValueFormatter.FormatPrimary(primaryKPIValue.KPIType, primaryKPIValue.Value,
                        primaryKPIValue.Unit, primaryKPIValue.OriginalValue));

                    sb.Append(" - additional values: ");
                }
                

                //additional KPI values
                int additionalStartLength = sb.Length;
                // Sorted by GetKPIOrder and skipping the primary, so type Id 4 comes first (order
                // 1), others follow by Id (20 + Id), and Id 1 comes last (order 99).
                foreach (var additionalKPIValue in RouteOptimizationKPIValues.OrderBy(k => GetKPIOrder(k.KPIType.Id)).Where(k => k.KPIType.Id != primaryKPIValueId))
                {
                    // Comparing with the length recorded before the loop adds the comma only
                    // between additional values and never right after the primary separator.
                    if (sb.Length > additionalStartLength)
                    {
                        sb.Append(", ");
                    }

                    var valueFormatter = KPIValueFormatConverter.CreateFormatConverter(additionalKPIValue.KPIType);
                    sb.Append(valueFormatter.FormatAdditional(additionalKPIValue.KPIType, additionalKPIValue.Value,
                        additionalKPIValue.Unit, additionalKPIValue.OriginalValue));
                }

                // The brackets are added even when nothing was appended, so a non-null but empty
                // KPI list yields "()".
                sb.Insert(0, "(");
                sb.Append(")");
                return sb.ToString();
            }
        }

        /// <summary>
        /// Defines the orderings for additional KPI value. Last is last.
        /// </summary>
        /// <param name="kpiId"></param>
        /// <returns></returns>
        int GetKPIOrder(int kpiId)
        {
            // Id 4 maps to 1 and Id 1 to 99; any other Id maps to 20 + Id, so Id 2 gives 22 and Id
            // 7 gives 27.
            switch (kpiId)
            {
                case 1:
                    return 99;
                case 4:
                    return 1;
            }
            return 20 + kpiId;
        }

        /// <summary>
        /// Maps trigger Id 1 to KPI Id 1, trigger Id 2 to KPI Id 4 and trigger Id 3 to KPI Id 7;
        /// any other trigger gives 0.
        /// </summary>
        private int GetPrimaryKPIValueIdFromTrigger(RouteOptimizationTrigger routeOptimizationTrigger)
        {
            if (routeOptimizationTrigger.Id == 1)
            {
                return 1;
            }
            if (routeOptimizationTrigger.Id == 2)
            {
                return 4;
            }
            if (routeOptimizationTrigger.Id == 3)
            {
                return 7;
            }
            return 0;
        }

        /// <summary>
        /// Raised on set and also by RaiseAllRouteOptimizationPropertyChanged.
        /// </summary>
        public string RouteOptimizationATCRoute
        {
            get { return m_RouteOptimizationAtcRoute; }
            set
            {
                m_RouteOptimizationAtcRoute = value;
                RaisePropertyChanged("RouteOptimizationATCRoute");
            }
        }

        /// <summary>
        /// Is only used by Draft-flights
        /// </summary>
        public string RouteRemarks { get; set; }
        #endregion

        public bool ContainsNotificationItemOfType(Type type)
        {
            // Relies on NotificationItems having been created in the constructor.
            return NotificationItems.ContainsKey(type);
        }

        public void AddNotificationItem(FlightListNotificationItem item)
        {
            // A second item of a type already present is ignored silently and raises no events.
            if (!ContainsNotificationItemOfType(item.GetType()))
            {
                NotificationItems.Add(item.GetType(), item);
                // Images of all currently occupied slots are frozen each time an item is added, so
                // items that were added earlier are frozen again.
                FreezeNotificationImages();
                RaiseAllItemsNotificationChanged();
            }
        }

        /// <summary>
        /// An index outside the current item count is ignored.
        /// </summary>
        public void RemoveNotificationItem(int index)
        {
            Type key = GetKeyFromIndex(NotificationItems, index);
            if (key == null)
                return;
            RemoveNotificationItem(key);
        }

        public void RemoveNotificationItem(Type key)
        {
            // Removing a type that is not present changes nothing but still raises the slot
            // notifications.
            NotificationItems.Remove(key);
            RaiseAllItemsNotificationChanged();
        }

        /// <summary>
        /// Removing or adding one item can shift the others to different positions, so all five
        /// slots are refreshed rather than only the affected one.
        /// </summary>
        private void RaiseAllItemsNotificationChanged()
        {
            RaisePropertyChanged("NotificationItem1");
            RaisePropertyChanged("NotificationItem2");
            RaisePropertyChanged("NotificationItem3");
            RaisePropertyChanged("NotificationItem4");
            RaisePropertyChanged("NotificationItem5");
        }

        public FlightItem(FlightListViewModel parent ,Guid gufi)
        {
            m_ParentViewModel = parent;
            // Guid.Empty is replaced by a new Guid so every item has a distinct non-empty
            // identifier.
            Gufi = gufi == Guid.Empty ? Guid.NewGuid() : gufi;
            // The property name mapping must exist before FlightSpecificationChanged can be
            // handled; derived classes can override the mapping.
            initializeNotifyChangePropertyList();
            // The notification dictionary is created here, so the add, remove and contains methods
            // can use it without a null check.
            if (NotificationItems == null)
            {
                NotificationItems = new Dictionary<Type,FlightListNotificationItem>();
            }
        }

        protected virtual void initializeNotifyChangePropertyList()
        {
            // Both entries are handled by dedicated branches in ChangePropertyValue; the
            // reflection branch there only serves further entries that an override adds.
            m_NotifyChangePropertyList = new Dictionary<string, string>
            {
                {"AutoManual", "AutoMan"},
                {"CrewBriefingId", "CrewBriefingId"}
            };
        }

        /// <summary>
        /// Handler for flight specification changes: it reacts only when the sender is an
        /// EFlightSpecification and the event ends a transaction whose trigger is a property
        /// change, and it ignores every other call.
        /// </summary>
        public void FlightSpecificationChanged(object sender,EventArgs e)
        {
            var flightSpec = sender as EFlightSpecification;
            if (flightSpec == null)
                return;
            var transactionEndedEventArgs = e as ASTransactionEndedEventArgs;
            if (transactionEndedEventArgs == null)
            {
                return;
            }
            
            ASPropertyChangedEventArgs propChanged = null;
            try
            {
                propChanged = transactionEndedEventArgs.TriggerEvent as ASPropertyChangedEventArgs;
            }
            catch (Exception)
            {
                propChanged = null;
            }
            if (propChanged == null)
            {
                return;
            }

            // A trigger event can report several property names; each mapped one is applied in
            // turn and unmapped names are skipped.
            foreach (var propertyName in propChanged.PropertyNames)
            {
                if (shouldRaisePropertyChangedEvent(propertyName))
                {
                    ChangePropertyValue(propertyName, flightSpec);
                }
            }

        }

        private void ChangePropertyValue(string flightSpecPropertyName, EFlightSpecification flightSpec)
        {
            // Names are compared upper-cased here, but they have already passed the case-sensitive
            // mapping lookup in shouldRaisePropertyChangedEvent.
            if (flightSpecPropertyName.ToUpperInvariant() == "AUTOMANUAL")
            {
                ChangeAutoMan(flightSpec);
            }
            else if (flightSpecPropertyName.ToUpperInvariant() == "CREWBRIEFINGID")
            {
                OptimizedRoute crewBriefingId;
                // Fetches the optimized route for the specification's CrewBriefingId through a
                // service client that is disposed as soon as the call returns.
                using (var pps = WebServiceFactoryFacade.GetPPSToCrewBriefingService())
                {
                    crewBriefingId = pps.GetOptimizedRoute(m_ParentViewModel.AssociatedUser, flightSpec.CrewBriefingId);
                }

                // Either attaches route optimization data with a notification, or clears the data
                // and removes any existing notification.
                if (m_ParentViewModel.ShouldShowRouteOptimizationNotification(crewBriefingId))
                {

                    // When a route optimization notification already exists, the stored status,
                    // result, trigger and KPI values are left unchanged.
                    if (!ContainsNotificationItemOfType(typeof(FlightListRouteOptimizationNotificationItem)))
                    {
                        RouteOptimizationStatus = crewBriefingId.Status;
                        // The result must be stored before the next calls, because
                        // GetRouteOptimizationNotificationItem is passed RouteOptimizationResult.
                        RouteOptimizationResult = crewBriefingId.Result;
                        RouteOptimizationTrigger = crewBriefingId.Trigger;
                        AddNotificationItem(m_ParentViewModel.GetRouteOptimizationNotificationItem(RouteOptimizationResult));
                        RouteOptimizationKPIValues = crewBriefingId.KPIValues;
                        
                    }
                    
                }
                else
                {
                    ClearRouteOptimizationData();
                    RemoveNotificationItem(typeof(FlightListRouteOptimizationNotificationItem));
                }
                // Raised unconditionally, so bound cells refresh even on the path where nothing
                // was changed.
                RaiseAllRouteOptimizationPropertyChanged();
                RaiseAllItemsNotificationChanged();
            }
            else
            {
                // Generic path: looks up the mapped FlightItem property and the specification
                // property by name and copies the value across by reflection.
                string flightItemPropertyName = getFlightItemPropertyName(flightSpecPropertyName);
                PropertyInfo flightItemPropertyInfo = this.GetType().GetProperty(flightItemPropertyName);

                // An unmapped name yields an empty string here, which matches no property, so the
                // method returns without changes.
                if (flightItemPropertyInfo == null)
                {//Property not found
                    return;
                }

                PropertyInfo flightSpecPropertyInfo = flightSpec.GetType().GetProperty(flightSpecPropertyName);

                if (flightSpecPropertyInfo == null)
                {//Property not found
                    return;
                }
                // Types must match exactly; for instance, a string property is never copied into
                // an int property or the reverse.
                if (flightItemPropertyInfo.PropertyType != flightSpecPropertyInfo.PropertyType)
                {//The Flight Item property and the flight spec property is not of the same type
                    return;
                }

                var newValue = flightSpecPropertyInfo.GetValue(flightSpec, null);

                // Set through reflection, so the FlightItem property must have an accessible
                // setter; the change event is then raised under the FlightItem's name.
                flightItemPropertyInfo.SetValue(this, newValue, null);

                RaisePropertyChanged(flightItemPropertyName);
            }
        }

        private void ChangeAutoMan(EFlightSpecification flightSpec)
        {
            if (flightSpec == null)
            {
                return;
            }

            // A null AutoManual in the specification becomes an empty string, so AutoMan is never
            // set to null from this path.
            string newValue = "";//Default is empty string

            if (flightSpec.AutoManual != null)
            {
                newValue = flightSpec.AutoManual;
            }
            

            AutoMan = newValue;
        }

        /// <summary>
        /// A property name from the specification is acted on only when it is a key of
        /// m_NotifyChangePropertyList; derived classes can override this choice.
        /// </summary>
        protected virtual bool shouldRaisePropertyChangedEvent(string flightSpecPropname)
        {
            bool result = false;
            if (m_NotifyChangePropertyList != null && m_NotifyChangePropertyList.ContainsKey(flightSpecPropname))
            {
                result = true;
            }

            return result;
        }

        /// <summary>
        /// Returns an empty string for names that have no mapping, which ChangePropertyValue then
        /// treats as not found.
        /// </summary>
        protected virtual string getFlightItemPropertyName(string flightSpecPropname)
        {
            string result = "";
            if (m_NotifyChangePropertyList != null && m_NotifyChangePropertyList.ContainsKey(flightSpecPropname))
            {
                result = m_NotifyChangePropertyList[flightSpecPropname];
            }

            return result;
        }

        #region "INotifyPropertyChanged"
        public event PropertyChangedEventHandler PropertyChanged;
        private void RaisePropertyChanged(string propertyName)
        {
            // The handler is read once into a local, so an unsubscribe between the null check and
            // the call cannot leave a null delegate to invoke.
            var handler = PropertyChanged;
            if (handler != null)
                handler(this, new PropertyChangedEventArgs(propertyName));
        }
        #endregion
        #region "Helpers"
        /// <summary>
        /// Freezes the image of each occupied slot; an item beyond the fifth slot is not touched
        /// here.
        /// </summary>
        public void FreezeNotificationImages()
        {
            if (NotificationItem1 != null && NotificationItem1.Image != null)
            {
                NotificationItem1.Image.Freeze();
            }
            if (NotificationItem2 != null && NotificationItem2.Image != null)
            {
                NotificationItem2.Image.Freeze();
            }
            if (NotificationItem3 != null && NotificationItem3.Image != null)
            {
                NotificationItem3.Image.Freeze();
            }
            if (NotificationItem4 != null && NotificationItem4.Image != null)
            {
                NotificationItem4.Image.Freeze();
            }
            if (NotificationItem5 != null && NotificationItem5.Image != null)
            {
                NotificationItem5.Image.Freeze();
            }
        }
        #endregion

        /// <summary>
        /// Setting status and result to null raises the route optimization property names through
        /// their setters; the KPI string is raised separately because that list does not include
        /// it.
        /// </summary>
        public void ClearRouteOptimizationData()
        {
            RouteOptimizationStatus = null;
            RouteOptimizationResult = null;
            RaisePropertyChanged("RouteOptimizationKPIValuesAsString");
        }
    }
}
