/*
 * Holds one point where a flight route crosses a country or FIR border, with its waypoint,
 * position, distance, timing, flight level and permit, and reports changes for data binding. Most
 * setters ignore an equal value, store the new one, then raise PropertyChanged. Permit and
 * IsSelected also raise their own events. Setting FlightLevel also derives Elevation. CalculateEET
 * estimates the elapsed time to this point by scaling distance, based on the item before it.
 */
using System;
using System.ComponentModel;
using SelnoTix.Utility.ASGeometry.Coordinates;

namespace SelnoTix.Domain.BorderIntersection.Entity
{
    public class BorderIntersectionItem :INotifyPropertyChanged
    {
        private BorderIntersectionItemType _borderIntersectionItemType;
        private string _countryISO;
        private string _countryName;
        private double _distanceFromStart;
        private DateTime _eat;
        private TimeSpan _eet;
        private string _firICAOCode;
        private string _firName;
        private double _flightLevel;
        private string _permit;
        private ISphericalCoordinate _position;
        private string _wayPoint;
        private bool _IsSelected;

        /// <summary>
        /// Raises no change notification and is overwritten whenever FlightLevel changes to a
        /// different value.
        /// </summary>
        public int Elevation { get; set; }

        /// <summary>
        /// Area used for figuring out what country the flight is entering
        /// </summary>
        public Area CountryEntryArea { get; set; }

        /// <summary>
        /// Area used for figuring out what country the flight is exiting
        /// </summary>
        public Area CountryExitArea { get; set; }

        /// <summary>
        /// Area used for figuring out what FIR the flight is entering
        /// </summary>
        public Area FIREntryArea { get; set; }

        /// <summary>
        /// Area used for figuring out what FIR the flight is exiting
        /// </summary>
        public Area FIRExitArea { get; set; }

        public double FlightLevel
        {
            get => _flightLevel;
            set
            {
                if (_flightLevel == value) return;
                _flightLevel = value;
                RaisePropertyChanged(nameof(FlightLevel));
                // Treats the flight level as hundreds of feet and converts to metres. For example,
                // 350 gives 35000 / 3.2808 ≈ 10668.1, stored as 10668. Math.Round rounds midpoints
                // to even, and Elevation changes raise no event.
                Elevation = (int)Math.Round(100 * value / 3.2808);
            }
        }

        public string FIRName
        {
            get => _firName;
            set
            {
                if (_firName == value) return;
                _firName = value;
                RaisePropertyChanged(nameof(FIRName));
            }
        }

        /// <summary>
        /// This distance is from departure airport
        /// </summary>
        public double DistanceFromStart
        {
            get => _distanceFromStart;
            set
            {
                if (_distanceFromStart == value) return;
                _distanceFromStart = value;
                RaisePropertyChanged(nameof(DistanceFromStart));
            }
        }

        public string WayPoint
        {
            get => _wayPoint;
            set
            {
                if (_wayPoint == value) return;
                _wayPoint = value;
                RaisePropertyChanged(nameof(WayPoint));
            }
        }

        public ISphericalCoordinate Position
        {
            get => _position;
            set
            {
                // On an interface type this compares references, so a new coordinate object with
                // identical values still counts as a change.
                if (_position == value) return;
                _position = value;
                RaisePropertyChanged(nameof(Position));
            }
        }

        public TimeSpan EET
        {
            get => _eet;
            set
            {
                if (_eet == value) return;
                _eet = value;
                RaisePropertyChanged(nameof(EET));
            }
        }

        public DateTime ETA
        {
            get => _eat;
            set
            {
                if (_eat == value) return;
                _eat = value;
                RaisePropertyChanged(nameof(ETA));
            }
        }

        public string CountryName
        {
            get => _countryName;
            set
            {
                if (_countryName == value) return;
                _countryName = value;
                RaisePropertyChanged(nameof(CountryName));
            }
        }

        public string Permit
        {
            get => _permit;
            set
            {
                if (_permit == value) return;
                _permit = value;
                RaisePropertyChanged(nameof(Permit));
                // PermitChanged fires after PropertyChanged and only when the permit text actually
                // differs.
                OnPermitChanged();
            }
        }

        public string FIRICAOCode
        {
            get => _firICAOCode;
            set
            {
                if (_firICAOCode == value) return;
                _firICAOCode = value;
                RaisePropertyChanged(nameof(FIRICAOCode));
            }
        }

        public string CountryISO
        {
            get => _countryISO;
            set
            {
                if (_countryISO == value) return;
                _countryISO = value;
                RaisePropertyChanged(nameof(CountryISO));
            }
        }

        public BorderIntersectionItemType BorderIntersectionItemType
        {
            get => _borderIntersectionItemType;
            set
            {
                if (_borderIntersectionItemType == value) return;
                _borderIntersectionItemType = value;
                RaisePropertyChanged(nameof(BorderIntersectionItemType));
            }
        }

        /// <summary>
        /// Raised from the IsSelected setter after its PropertyChanged notification.
        /// </summary>
        public event EventHandler IsSelectedChanged;
        protected virtual void OnIsSelectedChanged()
        {
            IsSelectedChanged?.Invoke(this, new EventArgs());
        }

        public bool IsSelected
        {
            get => _IsSelected;
            set
            {
                // Unlike the other setters this has no equality check, so assigning the same value
                // still raises both PropertyChanged and IsSelectedChanged.
                _IsSelected = value;
                RaisePropertyChanged("IsSelected");
                OnIsSelectedChanged();
            }
        }

        /// <summary>
        /// Plain auto-properties like this one raise no change notification.
        /// </summary>
        public string ConnectionToNextItem { get; set; }

        public double AdditionalDistance { get; set; }

        public event EventHandler PermitChanged;
        protected virtual void OnPermitChanged()
        {
            PermitChanged?.Invoke(this, new EventArgs());
        }

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Virtual so a subclass can intercept every notification raised by the setters.
        /// </summary>
        protected virtual void RaisePropertyChanged(string propertyName)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }

        public override string ToString()
        {
            // The distance is printed with at most two decimals, so 123.456 appears as 123.46.
            return
                $"Type: {BorderIntersectionItemType}, WayPoint: {WayPoint}, Dist: {DistanceFromStart:0.##}, FIRICAO: {FIRICAOCode}";
        }

        /// <summary>
        /// Interpolates time linearly by distance from the previous item's EET and distance. The
        /// result is only returned, so the caller must assign it to EET. Example: previous EET 10
        /// min, previous distance 100, this distance 150, total 500 over 100 min gives 50/500 ×
        /// 6000 s + 600 s = 1200 s, or 20 min.
        /// </summary>
        public TimeSpan CalculateEET(TimeSpan previousEET, double previousDistanceFromStart, double totalDistance,
            TimeSpan totalTime)
        {
            // A totalDistance of zero yields an infinite or NaN second count, and
            // TimeSpan.FromSeconds throws for both.
            return TimeSpan.FromSeconds((DistanceFromStart - previousDistanceFromStart) / totalDistance *
                                        totalTime.TotalSeconds +
                                        previousEET.TotalSeconds);
        }
    }
}
