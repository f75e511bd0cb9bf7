/*
 * Carries one territory row: the shared area ID, metadata and surface, plus a geo unit code, a
 * sovereign territory code, a name and a territory type ID.
 */
using SelnoTix.Utility.ASGeometry.Shapes;
using System.Xml.Linq;

namespace ASGISFoundation_v_0_1.Data_Transfer_Objects {
    public class FDTOTerritory : FDTOPoliticalArea {
        public FDTOTerritory(int territoryId, string geoUnitCode, string sovTerrCode, string name, int typeId, XElement xmlEncodedMetaDataMap, ASSurface territorySurface)
            : base(territoryId, xmlEncodedMetaDataMap, territorySurface) {
            GeoUnitCode = geoUnitCode;
            SovereignTerritoryCode = sovTerrCode;
            Name = name;
            TerritoryTypeId = typeId;
        }

        /// <summary>
        /// TerritoryId reads and writes AreaId, so both names always hold the same value.
        /// </summary>
        public int TerritoryId {
            get => AreaId;
            set => AreaId = value;
        }

        public string GeoUnitCode { get; set; }
        public string SovereignTerritoryCode { get; set; }
        public string Name { get; set; }

        public int TerritoryTypeId { get; set; }

    }
}
