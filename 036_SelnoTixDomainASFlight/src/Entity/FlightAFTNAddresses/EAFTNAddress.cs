using System.ComponentModel;
using SelnoTix.Utility.ASAviationCodes.ICAO;

namespace SelnoTix.Domain.ASFlight.Entity.FlightAFTNAddresses
{
    /// <summary>
    /// An AFTN address of a flight's filing list, with whether the flight plan is filed to it
    /// (AFTNAddressesCollection writes only those). A change of that flag is told to the dispatch page (ICAOFlightPlanningLite) that
    /// lists the addresses.
    /// </summary>
    public class EAFTNAddress : ICAOAFTNAddress, INotifyPropertyChanged
    {
        public EAFTNAddress(string code) : base(code)
        {
        }

        private bool m_ShouldFileTo = true;

        public event PropertyChangedEventHandler PropertyChanged;

        public bool ShouldFileTo
        {
            get { return m_ShouldFileTo; }
            set
            {
                m_ShouldFileTo = value;
                PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(nameof(ShouldFileTo)));
            }
        }
    }
}
