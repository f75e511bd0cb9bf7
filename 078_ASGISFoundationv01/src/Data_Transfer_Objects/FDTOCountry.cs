/*
 * Carries one country row: the shared area ID, metadata and surface, plus a code, a country type
 * ID and the ID of the territory it belongs to.
 */
using SelnoTix.Utility.ASGeometry.Shapes;
using System.Xml.Linq;

namespace ASGISFoundation_v_0_1.Data_Transfer_Objects {
    public class FDTOCountry : FDTOPoliticalArea {
        public FDTOCountry(int countryId, string isoCode, int countryTypeId, XElement xmlEncodedMetaDataMap, ASSurface countrySurface, int territoryId)
            : base(countryId, xmlEncodedMetaDataMap, countrySurface) {
            ISOCode = isoCode;
            CountryTypeId = countryTypeId;
            TerritoryId = territoryId;
        }

        /// <summary>
        /// CountryId is an alias of AreaId, so setting either one changes both.
        /// </summary>
        public int CountryId {
            get => AreaId;
            set => AreaId = value;
        }

        public string ISOCode { get; set; }
        public int CountryTypeId { get; set; }
        public int TerritoryId { get; set; }

    }
}
