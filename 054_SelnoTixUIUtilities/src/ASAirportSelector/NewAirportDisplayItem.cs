using System;
using System.Threading.Tasks;
using SelnoTix.Domain.Airport.Validation;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASUnits.Length;

namespace SelnoTix.UIUtilities.ASAirportSelector
{
    /// <summary>
    /// One airport of the airport picker (ASAirportSelector2). Distance, longest runway, category,
    /// important info and NOTAM come from delegates that the list's builder sets and are read only
    /// when the item asks for them; the NOTAM is fetched on a background task.
    /// </summary>
    public class NewAirportDisplayItem : AirportValidator
    {
        private Func<ASLength> m_distanceDelegate;
        private Func<ASLength> m_longestRunwayLengthDelegate;
        private Func<string> m_notamDelegate;
        private Func<string> m_airportCategoryDelegate;
        private Func<string> m_importantInfoDelegate;
        private bool m_isPriority;
        private IEAirportWX m_weatherData;
        private string m_notam;

        public bool IsPriority
        {
            get { return m_isPriority; }
            set { m_isPriority = value; NotifyPropertyChanged(nameof(IsPriority)); }
        }

        public string DisplayText
        {
            get { return Airport == null ? string.Empty : Airport.Identifier; }
        }

        public IEAirportWX WeatherData
        {
            get { return m_weatherData; }
            set { m_weatherData = value; NotifyPropertyChanged(nameof(WeatherData)); }
        }

        public ASLength Distance
        {
            get { return m_distanceDelegate?.Invoke(); }
        }

        public ASLength LongestRunwayLength
        {
            get { return m_longestRunwayLengthDelegate?.Invoke(); }
        }

        public string AirportCategory
        {
            get { return m_airportCategoryDelegate?.Invoke() ?? string.Empty; }
        }

        public string ImportantInfo
        {
            get { return m_importantInfoDelegate?.Invoke() ?? string.Empty; }
        }

        public bool IsNotamInitialised { get; private set; }

        public string Notam
        {
            get { return m_notam; }
            private set { m_notam = value; NotifyPropertyChanged(nameof(Notam)); }
        }

        public void setDistanceCalculationDelegate(Func<ASLength> distanceDelegate)
        {
            m_distanceDelegate = distanceDelegate;
        }

        public void setLongestRunwayLengthDelegate(Func<ASLength> longestRunwayLengthDelegate)
        {
            m_longestRunwayLengthDelegate = longestRunwayLengthDelegate;
        }

        public void setNotamDelegate(Func<string> notamDelegate)
        {
            m_notamDelegate = notamDelegate;
            IsNotamInitialised = false;
        }

        public void setAirportCategoryDelegate(Func<string> airportCategoryDelegate)
        {
            m_airportCategoryDelegate = airportCategoryDelegate;
        }

        public void setImportantInfoDelegate(Func<string> importantInfoDelegate)
        {
            m_importantInfoDelegate = importantInfoDelegate;
        }

        /// <summary>
        /// Fetches the NOTAM through its delegate on a background task and raises "Notam" when
        /// done, also when the fetch fails (the failure is logged and the NOTAM stays empty).
        /// </summary>
        public Task updateNotamDataAsync()
        {
            return Task.Run(() =>
            {
                string notam = null;
                try
                {
                    notam = m_notamDelegate?.Invoke();
                }
                catch (Exception ex)
                {
                    ASLogManager.Instance.GetLogger(typeof(NewAirportDisplayItem)).Warning("Could not load the NOTAM of " + DisplayText, ex);
                }
                IsNotamInitialised = true;
                Notam = notam;
            });
        }
    }
}
