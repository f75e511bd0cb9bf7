/*
 * Represents a sovereign country; SurfaceSet casts the stored surface and yields null when it is
 * not an ASSurfaceSet.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.GIS;
using SelnoTix.Utility.ASGeometry.Shapes;

namespace SelnoTix.ASGeography.Entity
{
    public class ESovereignCountry : EState, IESovereignCountry
    {
        public ESovereignCountry(long countryId, ASSurface surfaceSet, EGeoMetaDataMap metaData)
        : base(countryId, metaData, surfaceSet)
        { }

        public ASSurfaceSet SurfaceSet { get { return GeoSurface as ASSurfaceSet; } }
    }


}
