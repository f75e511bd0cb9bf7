/*
 * Builds and caches the geographic repositories from database DTO maps, in dependency order:
 * territories, then states, then economic zones. readRepositories loads all the DTO maps in one
 * pass. Each Get...Repository method rebuilds its entities from those maps. When maps or upstream
 * entities are missing, it first calls the previous stage with a forced update, so one request can
 * reload everything. Built repositories are stored in m_Repositories under an entity type key and
 * returned until a forced update; states are attached to territories and zones to states as they
 * are built.
 */
using System;
using System.Collections.Generic;
using SelnoTix.ASGeography.Entity;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.GIS;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASMediator;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces.Repository_Interfaces;
using SelnoTix.ASGeography.Adapter;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.ManagerRepository;
using ASGISFoundation_v_0_1;
using ASGISFoundation_v_0_1.Data_Transfer_Objects;
using System.Linq;

namespace SelnoTix.ASGeography.Mediator
{
    public class MGISManager : MBaseManager<string, IEPoliticalAreaUnit>, IMGISManager
    {
        /// <summary>
        /// Protected, so outside code obtains instances through CreateManagerInstance; every new
        /// manager registers itself with owner before the constructor returns.
        /// </summary>
        protected MGISManager(IManagersRepository owner)
        {
            m_Adapters = new Dictionary<Type, IAGISSetAdapter>();
            m_Repositories = new Dictionary<Type, MGISRepository>();
            owner.RegisterManager(this);
        }
    
     

        #region Private Fields

        /// <summary>
        /// Built repositories keyed by entity type; each of the three properties below reads and
        /// writes only its own key.
        /// </summary>
        private Dictionary<Type, MGISRepository> m_Repositories;

        private Dictionary<Type, IAGISSetAdapter> m_Adapters;

        /// <summary>
        /// This map and the next two come from one readRepositories call and are set to null
        /// together when that call hits an AggregateException, which makes the next Get call read
        /// again.
        /// </summary>
        private Dictionary<int, FDTOEconomicZone> m_DTOEconomicalZoneMap;

        private Dictionary<int, FDTOCountry> m_DTOCountriesMap;

        private Dictionary<int, FDTOTerritory> m_DTOTerritoryMap;

        /// <summary>
        /// Maps a country type id to its type record; createTerritory and GetCountryRepository take
        /// type names from here, and an id absent here makes those calls throw.
        /// </summary>
        private Dictionary<int, FDTOCountryType> m_DTOCountryTypesMap;

        /// <summary>
        /// State entities keyed by FeatureId; economic zones find their owning state here through
        /// CountryId.
        /// </summary>
        private Dictionary<int, EState> m_Countries;

        /// <summary>
        /// Territory entities keyed by Id; each state is added to the territory whose key equals
        /// its TerritoryId.
        /// </summary>
        private Dictionary<int, ESovereignNation> m_Territories;

        private Dictionary<int, EEconomicZone> m_EconomicZones;

        #endregion




        #region Public Properties

        public static IMGISManager CreateManagerInstance(IManagersRepository owner)
        {
            return new MGISManager(owner);
        }

        public MGISCountryRepository CountryRepository
        {
            get
            {
                // Returns null when the key is absent, holds null, or holds a repository of
                // another type, because of the as cast; the state repository lives under
                // typeof(ECountry).
                return m_Repositories.ContainsKey(typeof (ECountry)) && m_Repositories[typeof (ECountry)] != null
                   ? m_Repositories[typeof (ECountry)] as MGISCountryRepository
                   : null;
            }
            protected set
            {
                // Adds or replaces the entry, so the last assignment wins.
                if (m_Repositories.ContainsKey(typeof (ECountry)))
                    m_Repositories[typeof (ECountry)] = value;
                else
                    m_Repositories.Add(typeof (ECountry), value);
            }
        }

        public MGISTerritorialRepository TerritorialRepository
        {
            get
            {
                // Stored under typeof(ESovereignTerritory), although the entities inside are
                // ESovereignNation objects.
                return m_Repositories.ContainsKey(typeof (ESovereignTerritory)) && m_Repositories[typeof (ESovereignTerritory)] != null
                   ? m_Repositories[typeof (ESovereignTerritory)] as MGISTerritorialRepository
                   : null;
            }
            protected set
            {
                if (m_Repositories.ContainsKey(typeof (ESovereignTerritory)))
                    m_Repositories[typeof (ESovereignTerritory)] = value;
                else
                    m_Repositories.Add(typeof (ESovereignTerritory), value);
            }
        }

        public MGISEconomicalZoneRepository EconomicZoneRepository
        {
            get
            {
                return m_Repositories.ContainsKey(typeof (EEconomicZone)) && m_Repositories[typeof (EEconomicZone)] != null
                   ? m_Repositories[typeof (EEconomicZone)] as MGISEconomicalZoneRepository
                   : null;
            }
            protected set
            {
                if (m_Repositories.ContainsKey(typeof (EEconomicZone)))
                    m_Repositories[typeof (EEconomicZone)] = value;
                else
                    m_Repositories.Add(typeof (EEconomicZone), value);
            }
        }

        #endregion




        #region IMGISManager Members

        public IMGISTerritoryRepository GetTerritorialRepository(ILocation location, bool bForceUpdate = false)
        {
            // Rebuilds only when nothing is cached or the caller forces it; otherwise the cached
            // repository comes back unchanged.
            if (TerritorialRepository == null | bForceUpdate)
            {
                // The database is read again only when forced or when no territory DTOs are
                // loaded; a non-forced rebuild reuses the maps already in memory.
                if (bForceUpdate || m_DTOTerritoryMap == null || m_DTOTerritoryMap.Count == 0)
                {
                    readRepositories(location);
                }

                // A fresh dictionary replaces the old one, so states attached to earlier territory
                // objects are not carried over.
                m_Territories = new Dictionary<int, ESovereignNation>();

                foreach (var countryKeyValPair in m_DTOTerritoryMap)
                {
                    var country = createTerritory(countryKeyValPair);
                    if (country != null)
                    {
                        // Dictionary.Add throws on a duplicate Id, aborting the build before any
                        // repository is assigned.
                        m_Territories.Add(country.Id, country);
                    }
                }
                TerritorialRepository = new MGISTerritorialRepository(m_Territories.Values.ToList());
            }

            return TerritorialRepository;
        }


        public IMGISCountryRepository GetCountryRepository(ILocation location, bool bForceUpdate = false)
        {
            if (CountryRepository == null | bForceUpdate)
            {
                // m_Territories is checked as well because states are attached to territory
                // entities; the forced territory call rereads the database and rebuilds those
                // entities first.
                if (bForceUpdate || m_DTOCountriesMap == null || m_DTOTerritoryMap == null || m_Territories == null || m_DTOCountriesMap.Count == 0 ||
                    m_DTOTerritoryMap.Count == 0)
                {
                    // Load all dependencies.
                    GetTerritorialRepository(location, true);
                }

                m_Countries = new Dictionary<int, EState>();

                foreach (var countryKeyValPair in m_DTOCountriesMap)
                {
                    // The state's type id must exist in m_DTOCountryTypesMap, otherwise the
                    // indexer throws KeyNotFoundException and no repository is built.
                    var country = createState(countryKeyValPair, m_DTOCountryTypesMap[countryKeyValPair.Value.CountryTypeId].CountryType);
                    if (country != null)
                    {
                        // States whose type name createState does not recognise come back null and
                        // are left out of both the dictionary and their territory.
                        m_Countries.Add((int) country.FeatureId, country);
                        // A state whose TerritoryId matches no territory stays in the repository
                        // without being attached anywhere.
                        if (m_Territories.ContainsKey(country.TerritoryId))
                            m_Territories[country.TerritoryId].Add(country);
                    }
                }
                CountryRepository = new MGISCountryRepository(m_Countries.Values.ToList());
            }

            return CountryRepository;
        }

        public IMGISRepository GetEconomicalZonesRepository(ILocation location, bool bForceUpdate = false)
        {
            if (EconomicZoneRepository == null | bForceUpdate)
            {
                // Because this calls GetCountryRepository with a forced update, which in turn
                // forces territories, one forced zone request rereads the database and rebuilds
                // all three repositories.
                if (bForceUpdate || m_DTOEconomicalZoneMap == null ||
                    m_DTOCountriesMap == null || m_DTOTerritoryMap == null || m_Countries == null ||
                    m_DTOEconomicalZoneMap.Count == 0 || m_DTOCountriesMap.Count == 0 ||
                    m_DTOTerritoryMap.Count == 0)
                {
                    // Load all dependencies.
                    GetCountryRepository(location, true);
                }

                m_EconomicZones = new Dictionary<int, EEconomicZone>();
                foreach (var dto in m_DTOEconomicalZoneMap)
                {
                    var eez = new EEconomicZone(dto.Key, dto.Value.ISOCode, dto.Value.CountryId, dto.Value.Surface,
                                                EGeoMetaDataMap.FromXML(dto.Value.MetaDataMap));
                    if (eez != null)
                    {
                        m_EconomicZones.Add((int) eez.FeatureId, eez);
                        // The zone is linked to the state stored under its CountryId; a later zone
                        // with the same CountryId overwrites the earlier link, and zones with no
                        // matching state are kept unlinked.
                        if (m_Countries.ContainsKey(eez.CountryId))
                            m_Countries[eez.CountryId].EconomicZone = eez;
                    }
                }

                EconomicZoneRepository = new MGISEconomicalZoneRepository(m_EconomicZones.Values.ToList());
            }

            return EconomicZoneRepository;
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Entity dictionaries are cleared first so nothing built from older DTOs survives. Country
        /// types are read outside the try, so a failure there propagates without clearing the other
        /// maps. An AggregateException from the other three reads is logged, clears them and is
        /// rethrown.
        /// </summary>
        protected virtual void readRepositories(ILocation location)
        {
            var database = createDatabase(location);

            m_Territories = null;
            m_Countries = null;
            m_EconomicZones = null;

            m_DTOCountryTypesMap = database.GetCountryTypesMap();
            try
            {
                m_DTOTerritoryMap = database.GetTerritoriesMap();
                m_DTOCountriesMap = database.GetCountryMap();
                m_DTOEconomicalZoneMap = database.GetEconomicZoneMap();
            }
            catch (AggregateException ex)
            {
                s_Log.Warning("An action has thrown an exception. THIS WAS UNEXPECTED.", ex);
                m_DTOTerritoryMap = null;
                m_DTOCountriesMap = null;
                m_DTOEconomicalZoneMap = null;
                throw;
            }
            // Only reached when all three reads above succeeded.
            s_Log.DebugFormat("Found {0} territeroies, {1} countries, {2} econmic zones", m_DTOTerritoryMap.Count, m_DTOCountriesMap.Count, m_DTOEconomicalZoneMap.Count);
        }

        private ESovereignNation createTerritory(KeyValuePair<int, FDTOTerritory> territory)
        {
            // The dictionary key must equal the DTO's own TerritoryId and its type id must be
            // known; either failure throws ArgumentException and stops the whole territory build.
            if (territory.Key != territory.Value.TerritoryId)
                throw new ArgumentException("Illegal data read from database.");
            if (!m_DTOCountryTypesMap.ContainsKey(territory.Value.TerritoryTypeId))
                throw new ArgumentException("Unknown or unsupported territory type read from database.");

            // The territory's type name is taken from the country type map, and the final
            // constructor argument is passed as null.
            return new ESovereignNation(territory.Key, new EStateCode(territory.Value.GeoUnitCode),
                                        new EStateCode(territory.Value.SovereignTerritoryCode),
                                        m_DTOCountryTypesMap[territory.Value.TerritoryTypeId].CountryType,
                                        territory.Value.Name, territory.Value.Surface,
                                        null);
        }

        /// <summary>
        /// Turns a type name into an EState subclass, or null when no case matches.
        /// </summary>
        private EState createState(KeyValuePair<int, FDTOCountry> countryDTO, string typeName)
        {
            var metaDataMap = EGeoMetaDataMap.FromXML(countryDTO.Value.MetaDataMap);
            // GADM.org fix for checking if country is a sovereig state.
            string admin;
            string sovereignt;
            // A "Geo unit" whose metadata holds both admin and sovereignt is retyped: equal values
            // give "Sovereign country", different ones give "Country". For example, when both keys
            // read the same text, an ESovereignCountry is created. A "Geo unit" missing either key
            // keeps its name, matches no case and yields null.
            if (typeName == "Geo unit" && metaDataMap.TryLookupMetaData("admin", out admin) && metaDataMap.TryLookupMetaData("sovereignt", out sovereignt))
            {
                if (admin == sovereignt)
                {
                    typeName = "Sovereign country";
                }
                else
                {
                    typeName = "Country";
                }
            }

            EState retVal = null;
            switch (typeName)
            {
                case "Country":
                    retVal = new ECountry(countryDTO.Key, countryDTO.Value.Surface,
                                          metaDataMap);
                    break;
                case "Sovereign country":
                case "County":
                    retVal = new ESovereignCountry(countryDTO.Key, countryDTO.Value.Surface,
                                                   metaDataMap);
                    break;
                case "Indeterminate":
                    retVal = new EIndeterminateCountry(countryDTO.Key, countryDTO.Value.Surface,
                                                       metaDataMap);
                    break;
                case "Lease":
                    retVal = new ELeasedCountry(countryDTO.Key, countryDTO.Value.Surface,
                                                metaDataMap);
                    break;
                case "Disputed":
                    retVal = new EDisputedCountry(countryDTO.Key, countryDTO.Value.Surface,
                                                  metaDataMap);
                    break;
                case "Dependency":
                    retVal = new EDependencyCountry(countryDTO.Key, countryDTO.Value.Surface,
                                                    metaDataMap);
                    break;
            }
            if (retVal != null)
            {
                // TerritoryId is copied from the DTO so GetCountryRepository can attach the state
                // to its territory afterwards.
                retVal.TerritoryId = countryDTO.Value.TerritoryId;
                return retVal;
            }
            return null;
        }

        private ESovereignTerritory createTerritory(KeyValuePair<int, FDTOPoliticalArea> countryDTO)
        {

            return null;
        }

        private EEconomicZone createEconomicalZone(KeyValuePair<int, FDTOPoliticalArea> countryDTO)
        {

            return null;
        }

        #endregion


        #region Unchanged.

        public IMGISRepository GetGISSpatialRepository(ILocation location)
        {
            throw new NotImplementedException();
        }

        public bool AddGISFeature(IEPoliticalAreaUnit gisFeature, ILocation location)
        {
            throw new NotImplementedException();
        }

        protected override MGenericCompositeRepository<string, IEPoliticalAreaUnit> GetCompositeRepoType()
        {
            throw new NotImplementedException();
        }

        protected override MGenericRepository<string, IEPoliticalAreaUnit> instantiateRepository(
            IMGenericAdapter<string, IEPoliticalAreaUnit> adapter)
        {
            throw new NotImplementedException();
        }

        protected override IMAdapterFactory<string, IEPoliticalAreaUnit> getAdapterFacotry()
        {
            throw new NotImplementedException();
        }

        protected override IMLocator GetLocator()
        {
            throw new NotImplementedException();
        }

        #endregion
      /// <summary>
      /// Opens the database named by the BorderIntersectionConnectionString application setting;
      /// the location argument is not read here.
      /// </summary>
      private FGISDatabase createDatabase(ILocation location)
        {
            return new FGISDatabase(ASConfiguration.EApplication.GenericInstance.ApplicationSettings.BorderIntersectionConnectionString);
        }

        /// <summary>
        /// One logger shared by all instances, used by readRepositories for its warning and debug
        /// output.
        /// </summary>
        private static SelnoTix.Utility.ASErrorHandling.ASLog s_Log = SelnoTix.Utility.ASErrorHandling.ASLogManager.Instance.GetLogger(typeof(MGISManager));
    }

}
