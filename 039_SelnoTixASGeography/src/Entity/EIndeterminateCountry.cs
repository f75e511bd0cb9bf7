/*
 * Represents a country of undetermined status; SurfaceSet casts the stored surface and yields null
 * when it is not an ASSurfaceSet.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.GIS;
using SelnoTix.Utility.ASGeometry.Shapes;

namespace SelnoTix.ASGeography.Entity
{
    public class EIndeterminateCountry : EState, IEIndeterminateCountry
    {
        public EIndeterminateCountry(long countryId, ASSurface surface, EGeoMetaDataMap metaData)
        : base(countryId, metaData, surface)
        { }

        public ASSurfaceSet SurfaceSet { get { return GeoSurface as ASSurfaceSet; } }
    }


}
