/*
 * Carries the same five frequency and text pairs as EAdditionalAirportFrequencyInformation and
 * implements the same interface, plus an AirportICAOCode that ties a record to one airport. All
 * properties are plain settable strings with no validation.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.Airport
{
    public class EAdditionalInformation : IEAdditionalAirportFrequencyInformation
    {
        #region CTORs

        public EAdditionalInformation()
        {
        }

        #endregion CTORs

        #region Properties

        public string AirportICAOCode { get; set; }
        public string Frequency1 { get; set; }
        public string Text1 { get; set; }
        public string Frequency2 { get; set; }
        public string Text2 { get; set; }
        public string Frequency3 { get; set; }
        public string Text3 { get; set; }
        public string Frequency4 { get; set; }
        public string Text4 { get; set; }
        public string Frequency5 { get; set; }
        public string Text5 { get; set; }

        #endregion Properties
    }
}
