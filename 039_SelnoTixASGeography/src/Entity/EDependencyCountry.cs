/*
 * Represents a dependent country built from an identifier, a surface and metadata, with no
 * economic zone. Unlike the sibling country types, SurfaceSet hands back the stored surface
 * directly without casting it to a set.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.GIS;
using SelnoTix.Utility.ASGeometry.Shapes;
using System;

namespace SelnoTix.ASGeography.Entity
{
    public class EDependencyCountry : EState, IEDependencyCountry
    {
        public EDependencyCountry(long countryId, ASSurface surface, EGeoMetaDataMap metaData)
            : base(countryId, metaData, surface)
        {
        }

        public ASSurface SurfaceSet { get { return GeoSurface; } }

        public string SovereignState
        {
            get
            {
                throw new NotImplementedException();
            }
        }
    }
}
