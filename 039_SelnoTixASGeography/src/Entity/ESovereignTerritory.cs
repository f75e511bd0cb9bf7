using SelnoTix.Domain.ASInterfaces.EntityInterfaces.GIS;
using SelnoTix.Utility.ASGeometry.Shapes;
using System;

namespace SelnoTix.ASGeography.Entity
{
    /// <summary>
    /// Territory that needs all three codes non-empty at construction; the setters later allow any
    /// value.
    /// </summary>
    public class ESovereignTerritory : EDependencyCountry, IEMaritimeTerritory
    {
        public ESovereignTerritory(long countryId, EStateCode geoUnitCode, EStateCode territoryCode, EStateCode isoCode, ASSurfaceSet surfaceSet, EGeoMetaDataMap metaData)
          :base(countryId, surfaceSet, metaData)
        {
            // A default EStateCode holds null and is rejected here, as is an empty code.
            if ( string.IsNullOrEmpty(geoUnitCode.Code  ) || string.IsNullOrEmpty (territoryCode.Code) || string.IsNullOrEmpty (isoCode.Code))
            {
                throw new Exception("Illegal data");
            }
            GeoUnit = geoUnitCode;
            Territory = territoryCode;
            ISO = isoCode;
        }

        public EStateCode GeoUnit { get; set; }

        public EStateCode Territory { get; set; }

        public EStateCode ISO { get; set; }
    }
}
