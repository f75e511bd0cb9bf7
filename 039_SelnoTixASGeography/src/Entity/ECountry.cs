/*
 * Represents a country whose shape and attributes come from a metadata map, with an optional
 * economic zone passed to the base state. The sovereign-state name is read from the metadata, and
 * reading it throws when the "sovereignt" key is absent.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.GIS;
using SelnoTix.Utility.ASGeometry.Shapes;
using System;


namespace SelnoTix.ASGeography.Entity
{
    public class ECountry : EState, IECountry
    {
        
        public ECountry(long countryId, ASSurface surface, EGeoMetaDataMap metaData, EEconomicZone eez = null)
        : base(countryId, metaData, surface, eez)
        { }

        /// <summary>
        /// The "as" cast yields null when the stored surface is a single ASSurface rather than an
        /// ASSurfaceSet.
        /// </summary>
        public ASSurfaceSet SurfaceSet { get { return GeoSurface as ASSurfaceSet; } }

        public string SovereignState
        {
            get
            {
                if (!MetaDataMap.TryLookupMetaData("sovereignt", out string sov))
                {
                    throw new Exception("Sovereign Nationality attribute Not found");
                }
                return sov;
            }
        }
    }


}
