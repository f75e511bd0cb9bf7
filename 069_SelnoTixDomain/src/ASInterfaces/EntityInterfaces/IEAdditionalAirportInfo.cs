using SelnoTix.NavigationDatabase.Interfaces;
using System;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    /// <summary>
    /// Interface describing additional airport information
    /// </summary>
    public interface IEAdditionalAirportInfo: Identifiable<string>, IEquatable<IEAdditionalAirportInfo>
    {
        /// <summary>
        /// An accompanying airport where information should be linked to. 
        /// The identifier of the airport is the PK
        /// </summary>
        IAirport Airport { set; get; }

        /// <summary>
        /// Do flight plans to this airport which contain a SID or STAR define it as flown?
        /// </summary>
        bool ShouldUseSIDSTARInATC { get; set; }

        /// <summary>
        /// General comment field
        /// </summary>
        string Comment { get; set; }

        /// <summary>
        /// A category field for the airport
        /// </summary>
        string AirportCategory { get; set; }

        /// <summary>
        /// Distances of SIDs
        /// </summary>
        string SIDDistance { get; set; }

        /// <summary>
        /// Distances of STARs
        /// </summary>
        string STARDistance { get; set; }

        /// <summary>
        /// Information relevant for this airport
        /// </summary>
        string ImportantInformation { get; set; }

        /// <summary>
        /// Frequency information
        /// </summary>
        IEAdditionalAirportFrequencyInformation FrequencyInformation { get; set; }
    }
}
