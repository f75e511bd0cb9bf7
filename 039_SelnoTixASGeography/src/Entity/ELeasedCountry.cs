/*
 * Represents a leased country built from an identifier, a surface and metadata. Its SurfaceSet
 * casts the stored surface to ASSurfaceSet, so it yields null when the surface is a single
 * ASSurface.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.GIS;
using SelnoTix.Utility.ASGeometry.Shapes;
using System;

namespace SelnoTix.ASGeography.Entity
{
    public class ELeasedCountry : EState, IELeasedCountry
    {
        public ELeasedCountry(long countryId, ASSurface surface, EGeoMetaDataMap metaData)
        : base(countryId,  metaData, surface)
        { }

        public ASSurfaceSet SurfaceSet { get { return GeoSurface as ASSurfaceSet; } }

        public string OwnerState
        {
            get
            {
                throw new NotImplementedException();
            }
        }

        public string LeaserState
        {
            get
            {
                throw new NotImplementedException();
            }
        }
    }


}
