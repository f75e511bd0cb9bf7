/*
 * Serves as the base for all country-like entities, deriving names, ISO codes and figures from
 * metadata keys. String lookups throw for missing mandatory keys and return "" for optional ones;
 * numeric lookups turn anything unparsable or negative into -1. Identity and equality follow
 * GeographicalName, which is the "geounit" value. The constructor stores the shape, the metadata
 * and the optional economic zone, and starts adjacency as an empty HashSet.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.GIS;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASGeometry.Shapes;
using System;
using System.Collections.Generic;

namespace SelnoTix.ASGeography.Entity
{
    public abstract class EState : IEPoliticalStateUnit
    {
        private long m_FeatureId;
        /// <summary>
        /// Not set by the constructor, so it stays 0 until the setter is used.
        /// </summary>
        private int m_TerritoryId;
        private EGeoMetaDataMap m_MetaData;
        private ASSurface m_Shape = null;
        
        private ICollection<IEGeoArea> m_AdjacentAreas;

        private EEconomicZone m_EconomicZone = null;

        protected EState(long featureId, EGeoMetaDataMap metaData, ASSurface shape, EEconomicZone eez=null)
        {
            m_FeatureId = featureId;
            m_MetaData = metaData;
            m_Shape = shape;
            // A HashSet ignores a repeated area, judged by the areas' own equality and hash code.
            m_AdjacentAreas = new HashSet<IEGeoArea>();
            m_EconomicZone = eez;
        }
        public long FeatureId { get { return m_FeatureId; } }

        public string ISO2Code { get { return getMetaDataStringValue("iso_a2"); ; } }

        public string ISO3Code { get { return getMetaDataStringValue("iso_a3"); ; } }

        /// <summary>
        /// An "iso_n3" value such as "-99" is negative and becomes -1, as does any non-numeric
        /// text.
        /// </summary>
        public long ISOCode { get { return getMetaDataLongValue("iso_n3"); } } //conversion

        public string Adm0Code { get { return getMetaDataStringValue("adm0_a3"); } }
        public string SUCode { get { return getMetaDataStringValue("su_a3"); } }
        public string GUCode { get { return getMetaDataStringValue("gu_a3"); } }

        public string AreaName { get { return getMetaDataStringValue("name"); } }
        public string AdministrativeName { get { return getMetaDataStringValue("admin", false); } }

        public string GeographicalName { get { return getMetaDataStringValue("geounit", false ); } }

        /// <summary>
        /// Missing, unparsable or negative values give -1. Example: "3000000000" exceeds Int32 and
        /// fails to parse, so the result is -1, while "1500000" gives 1500000.
        /// </summary>
        public int EstimatedPopulation { get { return (int)getMetaDataLongValue("pop_est", false); } }
        public int EstimatedGrossProduct { get { return (int)getMetaDataLongValue("gdp_md_est" , false); } }

        public int TerritoryId { get { return m_TerritoryId; } set { m_TerritoryId = value; } }

        public ASSurface GeoSurface => m_Shape;
        public EGeoMetaDataMap MetaDataMap => m_MetaData;

        public EEconomicZone EconomicZone { get { return m_EconomicZone; } set { m_EconomicZone = value; } }

        /// <summary>
        /// The "sov_a3" key is mandatory here, so reading this throws when it is absent.
        /// </summary>
        public string GeoCode => getMetaDataStringValue("sov_a3");

        /// <summary>
        /// Unlike this check, TryLookup and the metadata getters dereference m_MetaData, so they
        /// need a non-null map.
        /// </summary>
        public bool HasMetaData => m_MetaData != null && !m_MetaData.IsEmpty;

        public bool TryLookup(string metaDataName, out string value)
        {
            return m_MetaData.TryLookupMetaData(metaDataName, out value );
        }

        protected virtual string getMetaDataStringValue ( string metaDataName, bool bMandatory = true)
        {
            if ( !m_MetaData.TryLookupMetaData( metaDataName, out string retVal ))
            {
                if (bMandatory)
                {
                    throw new Exception("Missing meta data '" + metaDataName + "'");
                }
                else
                    return "";
            }
                
            return retVal;
        }
        /// <summary>
        /// A missing optional key returns "", which fails Int32.TryParse and gives -1. Parsing goes
        /// through Int32, so values above 2147483647 also give -1 even though the return type is
        /// long.
        /// </summary>
        protected virtual long getMetaDataLongValue ( string metaDataName, bool bMandatory = true)
        {
            if ( !Int32.TryParse(getMetaDataStringValue(metaDataName, bMandatory), out int retVal) || retVal < 0)
            {
                retVal = -1;
            }
            return (long)retVal;
        }

        public string GetIdentifier()
        {
            return GeographicalName;
        }

        /// <summary>
        /// The other unit is dereferenced, so it must not be null. Two states both missing
        /// "geounit" compare equal because both identifiers are "".
        /// </summary>
        public bool Equals(IEPoliticalAreaUnit other)
        {
            return this.GetIdentifier() == other.GetIdentifier();
        }

        public ICollection<IEGeoArea> AdjacentAreas { get => m_AdjacentAreas; set => m_AdjacentAreas = value; }

        /// <summary>
        /// Political units are compared by identifier only; any other area is compared by surface,
        /// which needs a non-null GeoSurface on this state.
        /// </summary>
        public bool Equals(IEGeoArea other)
        {
            if (other is IEPoliticalAreaUnit)
                // we don't need to compare adjacent countries 
                return this.GetIdentifier() == ((other as IEPoliticalAreaUnit).GetIdentifier());
            else
                return this.GeoSurface.Equals(other.GeoSurface);
        }
    }


}
