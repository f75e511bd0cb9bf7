/*
 * View model for one route row in a list. Every property with a backing field raises
 * PropertyChanged only when its value actually changes, and the item listens to its own
 * PropertyChanged to keep an IsDirty flag. Dirty tracking stays off until EnableIsDirty is called,
 * so a loader can fill the properties first and only later edits mark the row. IsDirty and
 * IsMarkedForAction are excluded from tracking. Setting IsMarkedForAction also fires
 * IsMarkedForActionChangedEvent. Grid validation comes from the IDataErrorInfo indexer, which
 * checks departure, destination and initial flight level.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using SelnoTix.Utilities.GenericSearchEngine.Attributes;
using SelnoTix.Utilities.GenericSearchEngine.Interfaces;
using SelnoTix.UIInfrastructure.ViewModels;
using SelnoTix.Utility.ASUnits.Pressure;

namespace SelnoTix.RouteEditor.ViewModel
{
    public class RouteListViewItem : ASViewModelBase, ICloneable, IEditableObject, ISearchable, IDataErrorInfo
    {
        /// <summary>
        /// Public delegate field, invoked with null event args each time IsMarkedForAction is set,
        /// whether or not the value changed.
        /// </summary>
        public EventHandler IsMarkedForActionChangedEvent;
        
        private string _name;
        private string _type;
        private string _variant;
        private string _routeUniqueId;
        private string _departureAirport;
        private string _destinationAirport;
        private string _sid;
        private string _atcRoute;
        private string _star;
        private string _remarks;
        private string _lastValidatedErrorString;
        private string _lastValidatedWithNavCycle;
        private ASFeetFlightLevel _initialFlightlevel;
        private ASFeetFlightLevel _minFlightlevel;
        private ASFeetFlightLevel _maxFlightlevel;
        private bool _isMarkedForAction;
        private DateTime _validFromDate;
        private DateTime _validToDate;
        private DateTime _dateOfLastFlight;
        private string _dayOfWeek;
        private bool? _isValid;
        private bool? _useSpecifiedATCRoutingForFiling;
        /// <summary>
        /// False until EnableIsDirty is called; while false, OnPropertyChanged ignores every
        /// change.
        /// </summary>
        private bool _isDirtyEnabled = false;
        private bool _isDirty;

        public RouteListViewItem()
        {
            // Starts as false rather than null. It is set before the handler is registered and
            // while tracking is off, so it does not mark the row dirty.
            UseSpecifiedATCRoutingForFiling = false;
            // IsDirty must stay on this list. Its setter raises PropertyChanged without comparing
            // values, so without the exclusion, setting it would re-enter OnPropertyChanged and
            // set it again without end.
            NonDirtyFieldNames = new List<string>{ "IsDirty", "IsMarkedForAction" };
            RegisterForPropertyChanged();
        }

        public void RegisterForPropertyChanged()
        {
            // Removing the handler before adding it keeps exactly one subscription, however often
            // this method is called.
            PropertyChanged -= OnPropertyChanged;
            PropertyChanged += OnPropertyChanged;
        }

        /// <summary>
        /// Once tracking is on, sets IsDirty for any tracked property change. It never clears the
        /// flag, so resetting IsDirty to false is up to the caller.
        /// </summary>
        private void OnPropertyChanged(object sender, PropertyChangedEventArgs e) 
        {
            // If dirty logic is not enabled set bounce out
            if (!_isDirtyEnabled)
            {
                return;
            }

            // Dont process a property for dirty flag if it is one of the listed non dirty fields.
            if (NonDirtyFieldNames.Contains(e.PropertyName))
            {
                return;
            }

            IsDirty = true;
        }

        private List<string> NonDirtyFieldNames { get; }
        
        public int Id
        {
            get; set;
        }

        [Searchable]
        public string Name
        {
            get { return _name; }
            set
            {
                // The equality check means assigning the same value raises no notification and so
                // cannot mark the row dirty; the other backed setters follow the same pattern.
                if (_name == value)
                {
                    return;
                }

                _name = value;
                RaisePropertyChanged("Name");
            }
        }

        public string Type
        {
            get { return _type; }
            set
            {
                if (_type == value)
                {
                    return;
                }

                _type = value;
                RaisePropertyChanged("Type");
            }
        }

        public string Variant
        {
            get { return _variant; }
            set
            {
                if (_variant == value)
                {
                    return;
                }

                _variant = value;
                RaisePropertyChanged("Variant");
            }
        }

        public string RouteUniqueId
        {
            get { return _routeUniqueId; }
            set
            {
                if (_routeUniqueId == value)
                {
                    return;
                }

                // Unlike the other backed setters, this one raises no PropertyChanged. A new id is
                // therefore not pushed to bindings and is not counted as a dirty change.
                _routeUniqueId = value;
            }
        }

        [Searchable]
        public string DepartureAirport
        {
            get { return _departureAirport; }
            set
            {
                if (_departureAirport == value)
                {
                    return;
                }

                _departureAirport = value;
                RaisePropertyChanged("DepartureAirport");
            }
        }

        [Searchable]
        public string DestinationAirport
        {
            get { return _destinationAirport; }
            set
            {
                if (_destinationAirport == value)
                {
                    return;
                }

                _destinationAirport = value;
                RaisePropertyChanged("DestinationAirport");
            }
        }

        /// <summary>
        /// Auto properties like this raise no PropertyChanged, so changing them never marks the row
        /// dirty.
        /// </summary>
        public string Alternate1Airport { get; set; }

        public string Alternate2Airport { get; set; }

        [Searchable]
        [Editable]
        public string SID
        {
            get { return _sid; }
            set
            {
                if (_sid == value)
                {
                    return;
                }

                _sid = value;
                RaisePropertyChanged("SID");
            }
        }

        [Searchable]
        [Editable]
        public string ATCRoute
        {
            get { return _atcRoute; }
            set
            {
                if (_atcRoute == value)
                {
                    return;
                }

                _atcRoute = value;
                RaisePropertyChanged("ATCRoute");
            }
        }

        [Searchable]
        [Editable]
        public string STAR
        {
            get { return _star; }
            set
            {
                if (_star == value)
                {
                    return;
                }

                _star = value;
                RaisePropertyChanged("STAR");
            }
        }

        [Searchable]
        [Editable]
        public string Remarks
        {
            get { return _remarks; }
            set
            {
                if (_remarks == value)
                {
                    return;
                }

                _remarks = value;
                RaisePropertyChanged("Remarks");
            }
        }

        public string LastValidatedErrorString
        {
            get { return _lastValidatedErrorString; }
            set
            {
                if (_lastValidatedErrorString == value)
                {
                    return;
                }

                _lastValidatedErrorString = value;
                RaisePropertyChanged("LastValidatedErrorString");
            }
        }

        public string LastValidatedWithNavCycle
        {
            get { return _lastValidatedWithNavCycle; }
            set
            {
                if (_lastValidatedWithNavCycle == value)
                {
                    return;
                }

                _lastValidatedWithNavCycle = value;
                RaisePropertyChanged("LastValidatedWithNavCycle");
            }
        }

        public ASFeetFlightLevel InitialFlightlevel
        {
            get { return _initialFlightlevel; }
            set
            {
                // Flight levels are compared with ==, so whether an equal level held in a
                // different instance counts as a change depends on how ASFeetFlightLevel defines
                // equality.
                if (_initialFlightlevel == value)
                {
                    return;
                }

                _initialFlightlevel = value;
                RaisePropertyChanged("InitialFlightlevel");
            }
        }

        public ASFeetFlightLevel MinFlightlevel
        {
            get { return _minFlightlevel; }
            set
            {
                if (_minFlightlevel == value)
                {
                    return;
                }

                _minFlightlevel = value;
                RaisePropertyChanged("MinFlightlevel");
            }
        }

        public ASFeetFlightLevel MaxFlightlevel
        {
            get { return _maxFlightlevel; }
            set
            {
                if (_maxFlightlevel == value)
                {
                    return;
                }

                _maxFlightlevel = value;
                RaisePropertyChanged("MaxFlightlevel");
            }
        }

        public ASFeetFlightLevel Alternate1Flightlevel { get; set; }

        public ASFeetFlightLevel Alternate2Flightlevel { get; set; }

        /// <summary>
        /// No equality check here: every assignment, even of the same value, fires the event and
        /// the notification. Its name is in NonDirtyFieldNames, so marking a row never makes it
        /// dirty.
        /// </summary>
        public bool IsMarkedForAction
        {
            get { return _isMarkedForAction; }
            set
            {
                _isMarkedForAction = value;
                OnIsMarkedForActionChanged();
                RaisePropertyChanged("IsMarkedForAction");
            }
        }

        [Searchable]
        
        public DateTime ValidFromDate
        {
            get { return _validFromDate; }
            set
            {
                if (_validFromDate == value)
                {
                    return;
                }

                _validFromDate = value;
                RaisePropertyChanged("ValidFromDate");
            }
        }

        [Searchable]
        
        public DateTime ValidToDate
        {
            get { return _validToDate; }
            set
            {
                if (_validToDate == value)
                {
                    return;
                }

                _validToDate = value;
                RaisePropertyChanged("ValidToDate");
            }
        }

        [Searchable]
        
        public DateTime DateOfLastFlight
        {
            get { return _dateOfLastFlight; }
            set
            {
                if (_dateOfLastFlight == value)
                {
                    return;
                }

                _dateOfLastFlight = value;
                RaisePropertyChanged("DateOfLastFlight");
            }
        }

        public string DayOfWeek
        {
            get { return _dayOfWeek; }
            set
            {
                if (_dayOfWeek == value)
                {
                    return;
                }

                _dayOfWeek = value;
                RaisePropertyChanged("DayOfWeek");
            }
        }

        /// <summary>
        /// Null means no validation result has been stored yet; RouteValidator sets it to true or
        /// false.
        /// </summary>
        public bool? IsValid
        {
            get { return _isValid; }
            set
            {
                if (_isValid == value)
                {
                    return;
                }

                _isValid = value;
                RaisePropertyChanged("IsValid");
            }
        }

        [Searchable]
        
        public bool? UseSpecifiedATCRoutingForFiling
        {
            get { return _useSpecifiedATCRoutingForFiling; }
            set 
            {
                if(_useSpecifiedATCRoutingForFiling == value)
                {
                    return;
                }

                _useSpecifiedATCRoutingForFiling = value;
                RaisePropertyChanged("UseSpecifiedATCRoutingForFiling");
            }
        }

        /// <summary>
        /// Call this after loading the row's values, because assignments made before it leave
        /// IsDirty untouched. Nothing here turns tracking back off.
        /// </summary>
        public void EnableIsDirty()
        {
            _isDirtyEnabled = true;
        }

        /// <summary>
        /// Setting false clears the flag, and because IsDirty is excluded from tracking, the change
        /// does not set it again.
        /// </summary>
        public bool IsDirty
        {
            get { return _isDirty; }
            set
            {
                _isDirty = value;
                RaisePropertyChanged("IsDirty");
            }
        }

        private void OnIsMarkedForActionChanged()
        {
            // The field is read once so that the null test and the invocation use the same
            // delegate.
            EventHandler eventHandler = IsMarkedForActionChangedEvent;
            eventHandler?.Invoke(this, null);
        }

        #region ICloneable members

        /// <summary>
        /// MemberwiseClone copies fields only. The clone shares reference-type fields such as the
        /// NonDirtyFieldNames list, and it shares the IsMarkedForActionChangedEvent subscribers.
        /// The dirty flag and the tracking switch are copied as they are.
        /// </summary>
        public object Clone()
        {
            return (this.MemberwiseClone() as RouteListViewItem);
        }
        #endregion

        #region IEditableObject members

        /// <summary>
        /// These members keep no snapshot, so CancelEdit does not undo changes made since
        /// BeginEdit.
        /// </summary>
        public void BeginEdit()
        {
        }
        
        public void EndEdit()
        {
        }

        public void CancelEdit()
        {
        }

        #endregion

        #region IDataErrorInfo Members

        /// <summary>
        /// Returns an error text for the named column, or null when it is valid; only
        /// DepartureAirport, DestinationAirport and InitialFlightlevel are checked. Example: an
        /// initial flight level with Level 0 gives the "must be larger than 0" text. IsValidForSave
        /// applies the same rules.
        /// </summary>
        string IDataErrorInfo.this[string columnName]
        {
            get
            {
                if (columnName == "DepartureAirport" && string.IsNullOrEmpty(DepartureAirport))
                {
                    return "DEP (Departure airport) is required";
                }

                if (columnName == "DestinationAirport" && string.IsNullOrEmpty(DestinationAirport))
                {
                    return "DEST (Destination airport) is required";
                }

                if (columnName == "InitialFlightlevel" )
                {
                    if(InitialFlightlevel == null)
                    {
                        return "FL/DEST is required";
                    }

                    if(InitialFlightlevel.Level <= 0)
                    {
                        return "FL/DEST must be larger than 0";
                    }
                }

                return null;
            }
        }

        /// <summary>
        /// Always null, so only per-column errors are reported.
        /// </summary>
        string IDataErrorInfo.Error
        {
            get { return null; }
        }

        #endregion
    }
}
