/*
 * Base for countries, territories and economic zones, holding the ID, XML metadata and surface
 * they share.
 */
using SelnoTix.Utility.ASGeometry.Shapes;
using System.Xml.Linq;

namespace ASGISFoundation_v_0_1 {
    public class FDTOPoliticalArea {
        /// <summary>
        /// The constructor is protected, so only subclasses can create one.
        /// </summary>
        protected FDTOPoliticalArea(int areaId, XElement xmlEncodedMetaDataMap, ASSurface surface) {
            AreaId = areaId;
            MetaDataMap = xmlEncodedMetaDataMap;
            Surface = surface;
        }
        
        public int AreaId { get; set; }
        public XElement MetaDataMap { get; set; } 
        public ASSurface Surface { get; set; }
    }
}
