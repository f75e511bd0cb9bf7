/*
 * Describes a hotel by its address, contact details, room counts, price and location. Location is
 * a SphericPoint, while Distance, Price and Radius are free text.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class Hotel : EntityBase
    {
        public string Address { get; set; }

        public string City { get; set; }

        public string ContactPersonName { get; set; }

        public string Country { get; set; }

        /// <summary>
        /// Distance, Price and Radius are strings, so they cannot be compared as numbers without
        /// parsing.
        /// </summary>
        public string Distance { get; set; }

        public string Email { get; set; }

        public string FaxNumber { get; set; }

        public string HotelRoomsDescription { get; set; }

        public SphericPoint Location { get; set; }

        /// <summary>
        /// Both room counts are plain ints; no ordering between min and max is enforced here.
        /// </summary>
        public int MaxNumberOfRooms { get; set; }

        public int MinNumberOfRooms { get; set; }

        public string Name { get; set; }

        public string PhoneNumber { get; set; }

        public string Price { get; set; }

        public string Radius { get; set; }

        public string StateProvinceAbbreviation { get; set; }

        public string TollFreePhoneNumber { get; set; }

        public string WebSite { get; set; }

        public string ZipCode { get; set; }
    }
}
