/*
 * Represents a maritime economic zone as a dependency country that also carries an ISO code and
 * the identifier of the country it belongs to, both changeable after construction.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.GIS;
using SelnoTix.Utility.ASGeometry.Shapes;

namespace SelnoTix.ASGeography.Entity
{
    public class EEconomicZone : EDependencyCountry, IEMaritimeTerritory
    {
        private string m_ISOCode;
        private int m_CountryId;

        /// <summary>
        /// The int zone identifier is widened to the base's long feature identifier, and no
        /// economic zone of its own is set.
        /// </summary>
        public EEconomicZone(int zoneId, string isoCode, int countryId, ASSurface surface, EGeoMetaDataMap metaData)
          :base( zoneId, surface, metaData)
        {
            m_ISOCode = isoCode;
            m_CountryId = countryId;
        }
        public string ISOCode { get { return m_ISOCode; } set { m_ISOCode = value; } }

        public int CountryId { get { return m_CountryId; } set { m_CountryId = value; } }
    }
}
