using System;
using System.Threading.Tasks;
using SelnoTix.Domain.Airport;
using SelnoTix.Domain.Airport.Validation;
using SelnoTix.Utility.ASUnits.Length;

namespace SelnoTix.UIUtilities.ASAirportSelector
{
    /// <summary>
    /// An airport as the airport picker lists it: the airport, its runway-length selectability, whether it is one of
    /// the priority airports, its weather, and the values that are costly to get (distance, longest runway, NOTAMs,
    /// category, important information), each read through the delegate its creator sets, once, when first asked.
    /// </summary>
    public class NewAirportDisplayItem : AirportValidator
    {
        private Func<ASLength> m_DistanceCalculation;
        private Func<ASLength> m_LongestRunwayLengthCalculation;
        private Func<string> m_NotamLookup;
        private Func<string> m_AirportCategoryLookup;
        private Func<string> m_ImportantInfoLookup;
        private ASLength m_Distance;
        private ASLength m_LongestRunwayLength;
        private string m_AirportCategory;
        private string m_ImportantInfo;
        private string m_Notam;
        private bool m_IsNotamInitialised;
        private EAirportWX m_WeatherData;

        public bool IsPriority { get; set; }

        /// <summary>The code and the name of the airport, as the picker's text box shows it.</summary>
        public string DisplayText => Airport == null ? string.Empty : (Airport.Identifier + " " + Airport.Name).Trim();

        public EAirportWX WeatherData
        {
            get => m_WeatherData;
            set
            {
                m_WeatherData = value;
                NotifyPropertyChanged(nameof(WeatherData));
            }
        }

        /// <summary>The distance to the picker's reference point; null when the creator gave none.</summary>
        public ASLength Distance => m_Distance ?? (m_Distance = m_DistanceCalculation?.Invoke());

        public ASLength LongestRunwayLength => m_LongestRunwayLength ?? (m_LongestRunwayLength = m_LongestRunwayLengthCalculation?.Invoke());

        public string AirportCategory => m_AirportCategory ?? (m_AirportCategory = m_AirportCategoryLookup?.Invoke());

        public string ImportantInfo => m_ImportantInfo ?? (m_ImportantInfo = m_ImportantInfoLookup?.Invoke());

        public string Notam => m_Notam;

        public bool IsNotamInitialised
        {
            get => m_IsNotamInitialised;
            private set
            {
                m_IsNotamInitialised = value;
                NotifyPropertyChanged(nameof(IsNotamInitialised));
            }
        }

        public void setDistanceCalculationDelegate(Func<ASLength> distanceCalculation)
        {
            m_DistanceCalculation = distanceCalculation;
            m_Distance = null;
        }

        public void setLongestRunwayLengthDelegate(Func<ASLength> longestRunwayLengthCalculation)
        {
            m_LongestRunwayLengthCalculation = longestRunwayLengthCalculation;
            m_LongestRunwayLength = null;
        }

        public void setNotamDelegate(Func<string> notamLookup)
        {
            m_NotamLookup = notamLookup;
            m_Notam = null;
            IsNotamInitialised = false;
        }

        public void setAirportCategoryDelegate(Func<string> airportCategoryLookup)
        {
            m_AirportCategoryLookup = airportCategoryLookup;
            m_AirportCategory = null;
        }

        public void setImportantInfoDelegate(Func<string> importantInfoLookup)
        {
            m_ImportantInfoLookup = importantInfoLookup;
            m_ImportantInfo = null;
        }

        /// <summary>
        /// Reads the NOTAMs through the NOTAM delegate off the caller's thread; Notam and IsNotamInitialised are
        /// announced when they are in.
        /// </summary>
        public Task updateNotamDataAsync()
        {
            Func<string> lookup = m_NotamLookup;
            return Task.Run(() =>
            {
                m_Notam = lookup?.Invoke();
                NotifyPropertyChanged(nameof(Notam));
                IsNotamInitialised = true;
            });
        }
    }
}
