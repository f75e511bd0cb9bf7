/*
 * Describes one service listing at an airport, whose kind is set by ListingType. It carries
 * contact details, hours of operation and a set of typed amenities. Frequency is nullable, so a
 * listing may omit it.
 */
using System.Collections.Generic;

namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class AirportListing : EntityBase
    {
        /// <summary>
        /// Each Amenity pairs an AmenityType with free text, so one listing can hold several
        /// entries of the same type.
        /// </summary>
        public IEnumerable<Amenity> Amenities { get; set; }

        public string CallOutPhone { get; set; }

        public string Email { get; set; }

        public string Fax { get; set; }

        public double? Frequency { get; set; }

        public string HoursOfOperation { get; set; }

        public string ListingAIRLOC { get; set; }

        public AirportListingType ListingType { get; set; }

        public string LocalPhone { get; set; }

        public string Name { get; set; }

        /// <summary>
        /// Uses the Opened24Hours type rather than a bool, so it can hold more than a yes or no
        /// answer.
        /// </summary>
        public Opened24Hours Opened24Hours { get; set; }

        public string TollFreePhone { get; set; }

        public string WebSite { get; set; }
    }
}
