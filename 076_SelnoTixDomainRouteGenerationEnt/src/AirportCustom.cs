/*
 * One customs entry for an airport: city, state or province and a comment, plus landing-rights and
 * international flags that are false unless set.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class AirportCustom : EntityBase
    {
        #region  Properties

        public string City { get; set; }

        public string Comment { get; set; }

        public bool HasLandingRights { get; set; }

        public bool IsInternational { get; set; }

        public string StateProvinceAbbreviation { get; set; }

        #endregion
    }
}
