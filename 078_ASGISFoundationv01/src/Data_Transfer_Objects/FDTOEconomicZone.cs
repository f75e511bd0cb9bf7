/*
 * Carries one economic zone row: the shared area ID, metadata and surface, plus a code and the ID
 * of the country it belongs to.
 */
using SelnoTix.Utility.ASGeometry.Shapes;
using System.Xml.Linq;

namespace ASGISFoundation_v_0_1.Data_Transfer_Objects {
    public class FDTOEconomicZone : FDTOPoliticalArea {
        public FDTOEconomicZone(int zoneId, string isoCode, int countryId, XElement metaData, ASSurface surface)
            : base(zoneId, metaData, surface) {
            ISOCode = isoCode;
            CountryId = countryId;
        }

        public string ISOCode { get; set; }
        public int CountryId { get; set; }
    }
}
