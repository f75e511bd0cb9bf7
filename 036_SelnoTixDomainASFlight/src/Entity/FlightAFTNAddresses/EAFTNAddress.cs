using SelnoTix.Utility.ASAviationCodes.ICAO;

namespace SelnoTix.Domain.ASFlight.Entity.FlightAFTNAddresses
{
    /// <summary>
    /// An AFTN address of a flight's filing list, with whether the flight plan is filed to it
    /// (AFTNAddressesCollection writes only those).
    /// </summary>
    public class EAFTNAddress : ICAOAFTNAddress
    {
        public EAFTNAddress(string code) : base(code)
        {
        }

        public bool ShouldFileTo { get; set; } = true;
    }
}
