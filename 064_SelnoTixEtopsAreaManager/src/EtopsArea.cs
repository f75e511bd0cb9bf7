using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Linq;
using System.Linq.Expressions;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.EtopsAreaManager
{
    /// <summary>
    /// Business logic class for ETOPS areas. Holds an original and a current value.
    /// </summary>
    public class EtopsArea : INotifyPropertyChanged, IComparable<EtopsArea>
    {
        private string m_name;
        private string m_originalName;
        private ObservableCollection<IEEtopsAirport> m_airports;
        private bool m_airportsChanged;
        private bool m_existsInDb;
        private bool m_airportsLoaded;

        /// <summary>
        /// New areas start with ExistsInDb false. Areas loaded from storage start with it true.
        /// Both start with the original name equal to the name, so NameChanged starts false.
        /// </summary>
        public EtopsArea(string name, bool isNew = false)
        {
            m_name = name;
            m_originalName = name;
            m_existsInDb = !isNew;

            // This initial list has no CollectionChanged handler, and AirportsLoaded stays false
            // until Airports is assigned.
            m_airports = new ObservableCollection<IEEtopsAirport>();
        }

        public string Name
        {
            get => m_name;
            set
            {
                if (value != m_name)
                {
                    // The check uses the untrimmed input, so setting " A" when the name is "A"
                    // stores "A" but still raises both notifications. IsChanged is raised because
                    // it derives from the name.
                    m_name = value.Trim();
                    RaisePropertyChanged(() => Name);
                    RaisePropertyChanged(() => IsChanged);
                }
            }
        }

        /// <summary>
        /// Null leaves the current list as it is. Otherwise the sequence is copied into a new
        /// collection. Replacing the list this way does not count as an airport change.
        /// </summary>
        public void SetAirports(IEnumerable<IEEtopsAirport> airports)
        {
            if (airports != null)
            {
                Airports = new ObservableCollection<IEEtopsAirport>(airports);
            }
        }
        public ObservableCollection<IEEtopsAirport> Airports
        {
            get => m_airports;
            set
            {
                if (value != m_airports)
                {
                    m_airports = value;
                    m_airports.CollectionChanged += AirportsCollectionChanged;

                    // Any assignment counts as loaded, even an empty list.
                    m_airportsLoaded = true;

                    RaisePropertyChanged(() => Airports);
                }
            }
        }
        public string[] AirportIcaoCodes
        {
            get
            {
                var result = new List<string>();
                foreach (var airport in m_airports)
                {
                    result.Add(airport.ICAO);
                }

                return result.ToArray();
            }
        }
        public bool AirportsLoaded => m_airportsLoaded;

        /// <summary>
        /// Names set through Name are trimmed, so a name that differs from the original only by
        /// surrounding spaces reports a change.
        /// </summary>
        public bool NameChanged => m_originalName != m_name;
        public bool AirportsChanged => m_airportsChanged;

        public string OriginalName => m_originalName;

        public bool ExistsInDb
        {
            get => m_existsInDb;
            set => m_existsInDb = value;
        }

        #region INotifyPropertyChanged Members  ==============================
        /// <inheritdoc />
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Raises a property changed event for the provided property expression.
        /// To ensure type safety, the property name is extracted from the provided
        /// expression.
        /// </summary>
        protected void RaisePropertyChanged<T>(Expression<Func<T>> propertyExpression)
        {
            // Extract property name from expression and re-route to other RaisePropertyChange method
            var member = propertyExpression.Body as MemberExpression;
            RaisePropertyChanged(member != null ? member.Member.Name : propertyExpression.Name);
        }

        /// <summary>
        /// Raises a change notification indicating that a property value has changed.
        /// A name parameter is rewuired to know which property has changed.
        /// </summary>
        /// <param name="propertyName"> Name of property that has been changed </param>
        protected void RaisePropertyChanged(string propertyName)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }
        #endregion ===========================================================

        private void AirportsCollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            // Any add, remove, move or replace marks the list changed. The flag stays set until
            // SetSaved runs, even if the list goes back to its saved content.
            m_airportsChanged = true;
            RaisePropertyChanged(() => IsChanged);
        }

        /// <summary>
        /// This makes the current state the new baseline. It raises no change notification.
        /// </summary>
        public void SetSaved()
        {
            m_airportsChanged = false;
            m_originalName = m_name;
            m_existsInDb = true;
        }

        /// <summary>
        /// Clones only those properties that do not raise the IsChanged-event.
        /// </summary>
        public EtopsArea Clone()
        {
            // The clone starts from the original name and then gets the current name, so its
            // NameChanged matches this instance. No handler is attached yet, so nothing is
            // notified.
            var clone = new EtopsArea(OriginalName)
            {
                Name = Name
            };
            clone.SetAirports(Airports);
            // SetAirports never sets this flag and always sets the loaded flag, so both are copied
            // here afterwards.
            clone.m_airportsChanged = m_airportsChanged;
            clone.m_existsInDb = m_existsInDb;
            clone.m_airportsLoaded = m_airportsLoaded;

            return clone;
        }

        public bool IsChanged => NameChanged || AirportsChanged;

        public bool NameIsValid => !String.IsNullOrWhiteSpace(Name);
        public bool Contains(string icaoCode)
        {
            foreach (var airport in m_airports)
            {
                // string.Equals(string) is an ordinal, case-sensitive match.
                if (airport.ICAO.Equals(icaoCode))
                    return true;
            }

            return false;
        }

        /// <inheritdoc />
        public int CompareTo(EtopsArea other)
        {
            // string.CompareTo is culture-sensitive, so the sort order follows the current
            // culture.
            return Name.CompareTo(other.Name);
        }
    }
}
