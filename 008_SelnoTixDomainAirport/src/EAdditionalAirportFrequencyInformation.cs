/*
 * Mutable holder for up to five frequency strings, each paired with the Text property of the same
 * number, exposed through IEAdditionalAirportFrequencyInformation. Values are stored as given,
 * with no validation or format checks.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.Airport
{
    public class EAdditionalAirportFrequencyInformation : IEAdditionalAirportFrequencyInformation
    {
        #region CTORs

        public EAdditionalAirportFrequencyInformation()
        {
        }

        #endregion CTORs

        #region Properties

        /// <summary>
        /// Each FrequencyN goes with TextN; an unused pair is simply left null.
        /// </summary>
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
