/*
 * Represents a sovereign nation as a political area built from fixed codes, a name, a type, a
 * surface and a list of member states. Equality uses only the integer Id, and all three name
 * properties return the same nation name. The member-state list and the adjacency list are
 * private: states are added through Add, while adjacent areas are read only as an array snapshot.
 * Metadata lookup finds nothing for this type.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.GIS;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASGeometry.Shapes;
using System.Collections.Generic;
using System.Linq;

namespace SelnoTix.ASGeography.Entity
{
    public class ESovereignNation : IEPoliticalAreaUnit
    {
        int m_NationId;
        EStateCode m_GeoUnitCode;
        EStateCode m_SovereignStateCode;
        string m_NationName;
        ASSurface m_GeographicArea = null;
        List<EState> m_Countries = null;
        string m_TypeCode;
        private List<ESovereignNation> m_AdjacentAreas;

        public ESovereignNation(int nationId,
            EStateCode nationCode,
            EStateCode sovStateCode,
            string typeName,
            string nationName,
            ASSurface geographicArea,
            IEnumerable<EState> countries = null)
        {
            m_NationId = nationId;
            m_GeoUnitCode = nationCode;
            m_SovereignStateCode = sovStateCode;
            m_TypeCode = typeName;
            m_NationName = nationName;
            m_GeographicArea = geographicArea;

            // Copying the given sequence into a new list means later changes to the caller's
            // collection do not reach this nation.
            if (countries == null)
                m_Countries = new List<EState>();
            else
            {
                m_Countries = new List<EState>(countries);
            }
            m_AdjacentAreas = new List<ESovereignNation>();
        }
        public int Id { get { return m_NationId; } }

        public EStateCode Nation { get { return m_GeoUnitCode; } }

        public EStateCode SovereignState { get { return m_SovereignStateCode; } }

        public string TypeCode { get { return m_TypeCode; } }

        public string NationName { get { return m_NationName; } }

        public ASSurface GeographicArea {
            get
            {
                return m_GeographicArea ;
            }
            set
            {
                m_GeographicArea = value;
            }
        }

         /// <summary>
         /// Exposes the inner list typed as IEnumerable, so callers can read the states and add new
         /// ones only through Add.
         /// </summary>
         public IEnumerable<EState> Countries { get => m_Countries; }

        
        /// <summary>
        /// Adds the state after the membership check passes and throws ArgumentException when the
        /// check rejects it.
        /// </summary>
        public void Add(EState newCountry )
        {
            if (!verifyCountry(newCountry))
            {
                throw new System.ArgumentException("Illegal state - not belonging to given state");
            }
            m_Countries.Add(newCountry);
        }
        private bool verifyCountry(EState newCountry)
        {
            return true;
        }
        public string AreaName { get { return m_NationName; } }

        public string AdministrativeName { get { return m_NationName; } }

        public string GeographicalName { get { return m_NationName; } }

        public ASSurface GeoSurface => m_GeographicArea;
        /// <summary>
        /// ToArray returns a snapshot, and Add on that array throws NotSupportedException, so
        /// changes made through this property never reach m_AdjacentAreas.
        /// </summary>
        public ICollection<IEGeoArea> AdjacentAreas { get => m_AdjacentAreas.ToArray(); }

        /// <summary>
        /// Two areas are equal only when both are ESovereignNation with the same Id; names and
        /// shapes are ignored.
        /// </summary>
        public bool Equals(IEGeoArea other)
        {
            if (other == null)
                return false;
            return (other is ESovereignNation) && ((other as ESovereignNation).Id == Id);
        }

        /// <summary>
        /// For a default EStateCode this returns null rather than an empty string.
        /// </summary>
        public string GeoCode => m_GeoUnitCode.Code;

        public bool HasMetaData => true;

        /// <summary>
        /// Always reports failure and sets value to "", whatever name is asked for.
        /// </summary>
        public bool TryLookup(string metaDataName, out string value)
        {
            value = "";
            return false;
        }

        public string GetIdentifier()
        {
            return m_NationName;
        }

        public bool Equals(IEPoliticalAreaUnit other)
        {
            if ( other == null)
            {
                return false;
            }
            return ( other is ESovereignNation) && ((other as ESovereignNation).Id == Id);
                
        }
    }
}
