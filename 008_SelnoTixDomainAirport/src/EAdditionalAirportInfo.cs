using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Domain.Airport
{
    /// <summary>
    /// Two entries are equal when their airport identifiers match; the other fields are ignored.
    /// </summary>
    public class EAdditionalAirportInfo : IEAdditionalAirportInfo
    {
        /// <summary>
        /// Throws when Airport is not set.
        /// </summary>
        public string GetIdentifier()
        {
            return this.Airport.Identifier;
        }

        public bool Equals(IEAdditionalAirportInfo other)
        {
            if (other == null)
                return false;
            else
                return this.GetIdentifier().Equals(other.GetIdentifier());
        }
        /// <summary>
        /// Get and Set the Airport object.
        /// </summary>
        public IAirport Airport { get; set; }
        /// <summary>
        /// Get and set flag that the SID and STAR points should be included.
        /// </summary>
        public bool ShouldUseSIDSTARInATC { get; set; }
        /// <summary>
        /// Get and Set the SID distance.
        /// </summary>
        public string SIDDistance { get; set; }
        /// <summary>
        /// Get and Set the STAR distance.
        /// </summary>
        public string STARDistance { get; set; }
        /// <summary>
        /// Get and Set the airport category.
        /// </summary>
        public string AirportCategory { get; set; }
        /// <summary>
        /// Get and Set the Comment.
        /// </summary>
        public string Comment { get; set; }
        /// <summary>
        /// Get and Set the important information
        /// </summary>
        public string ImportantInformation { get; set; }

        /// <summary>
        /// Filled in from the frequency CSV during the merge in the manager.
        /// </summary>
        public IEAdditionalAirportFrequencyInformation FrequencyInformation { get; set; }
    }
}
