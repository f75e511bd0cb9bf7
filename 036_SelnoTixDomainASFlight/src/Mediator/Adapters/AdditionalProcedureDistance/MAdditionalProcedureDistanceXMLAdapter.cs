/*
 * Stores extra procedure distances in an XML file and answers queries on them; each entry is keyed
 * by airport, procedure identifier, runway and point. The constructor makes sure the file exists,
 * resolves the current navigation repository and hooks up a file-change reload strategy. The list
 * is read lazily on first access through AdditionalProcedureDistanceList. That read turns the
 * stored airport and runway identifiers back into navigation objects and drops entries that fail
 * to resolve or validate. Update and delete change the cached list and then rewrite the whole
 * file, while a reported file change or Clean empties the cache so the next access rereads it.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml;
using System.Xml.Serialization;
using SelnoTix.Domain.ASFlight.Entity.AdditionalProcedureDistance;
using SelnoTix.Domain.ASInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.AirportProcedure;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.DataReload;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.DataReloadStrategies;
using ASConfiguration;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.NavigationDatabase.Route;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASIoUtility;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.ASFlight.Mediator.Adapters.AdditionalProcedureDistance
{
    public class MAdditionalProcedureDistanceXMLAdapter : IMAdditionalProcedureDistanceAdapter, IMUserDataAdapter
    {
        #region Variables

        private readonly ASLog m_logger = ASLogManager.Instance.GetLogger(typeof(MAdditionalProcedureDistanceXMLAdapter));
        /// <summary>
        /// Full path of the backing file, built by joining dirPath and m_Filename with a backslash;
        /// every read and write goes through it.
        /// </summary>
        private readonly ASFileName xmlPath;
        private readonly string m_Filename = "AdditionalProcedureDistances.xml";
        private readonly IUser m_User;
        /// <summary>
        /// Upper bound for a loaded distance: an entry with 200 is kept, while one with 200.5 is
        /// skipped on load.
        /// </summary>
        private const double MaxAdditionalDistance = 200;
        /// <summary>
        /// Guards replacing or mutating the cached list and writing the file in the delete and
        /// update paths.
        /// </summary>
        private readonly object m_AdditionalProcedureDistanceLockObject = new object();

        #endregion

        #region Constructor and initialization

        public MAdditionalProcedureDistanceXMLAdapter(string dirPath, IUser user)
        {
            m_User = user;
            xmlPath = new ASFileName($@"{dirPath}\{m_Filename}");

            // Creating an empty document here means the first lazy read finds something to
            // deserialize.
            if(!xmlPath.Exists)
            {
                CreateNewFile(xmlPath);
            }

            // Must run before the list is first read, because loading resolves airport identifiers
            // through m_NAVRepo; if m_NAVRepo stays null, every stored entry is skipped on load.
            InitializeCurrentNavRepository();

            // The strategy watches the same file, and its DataChanged event is handled by
            // ReloadStrategy_DataChanged, which drops the cache.
            ReloadStrategy = new MFileChangedDataReloadStrategy(xmlPath);
            ReloadStrategy.DataChanged += ReloadStrategy_DataChanged;
        }

        /// <summary>
        /// Picks the most recent valid NAV data set for the current UTC time and keeps its
        /// repository. If there is no installed data, no valid set or no manager, it returns early
        /// and m_NAVRepo stays null.
        /// </summary>
        private void InitializeCurrentNavRepository()
        {
            var nav2DataSets = EApplication.GenericInstance.ApplicationSettings.GetInstalledNAV2Data();
            if (nav2DataSets == null)
                return;

            var nav2DataSet = nav2DataSets.GetMostRecentValidNAVDataSet(DateTime.UtcNow, false);
            if (nav2DataSet == null)
                return;
            var navManager = NavigationDataManagerAccessor.Instance(nav2DataSet.ConnectionString);
            if (navManager == null)
                return;
            m_NAVRepo = navManager.Repository;
        }

        #endregion

        #region IMAdditionalProcedureDistanceAdapter Members


        /// <summary>
        /// Matches all four keys exactly: airport and runway by Equals, identifiers by
        /// case-sensitive string equality. The filter is lazy but runs over a fresh copy of the
        /// list, so entries added or removed later are not seen, while distance changes on shared
        /// entry objects are.
        /// </summary>
        public IEnumerable<IAdditionalProcedureDistance> GetAdditionalProcedureDistances(IAirport airport, string procedureIdentifier, IRunway runway, string pointIdentifier)
        {
            var additionalProcedureDistanceList = AdditionalProcedureDistanceList().ToList();
            if (additionalProcedureDistanceList == null || !additionalProcedureDistanceList.Any())
                return new List<IAdditionalProcedureDistance>();

            return additionalProcedureDistanceList.Where(apd => apd.Airport.Equals(airport) && apd.ProcedureIdentifier == procedureIdentifier && apd.Runway.Equals(runway) && apd.PointIdentifier == pointIdentifier);
        }

        /// <summary>
        /// Works like the overload above, except that the runway is matched by its Identifier
        /// string instead of by Equals, for callers that only hold the runway identifier.
        /// </summary>
        public IEnumerable<IAdditionalProcedureDistance> GetAdditionalProcedureDistances(IAirport airport, string procedureIdentifier, string runwayIdentifier, string pointIdentifier)
        {
            var additionalProcedureDistanceList = AdditionalProcedureDistanceList().ToList();
            if (additionalProcedureDistanceList == null || !additionalProcedureDistanceList.Any())
                return new List<IAdditionalProcedureDistance>();

            return additionalProcedureDistanceList.Where(apd => apd.Airport.Equals(airport) && apd.ProcedureIdentifier == procedureIdentifier && apd.Runway.Identifier == runwayIdentifier && apd.PointIdentifier == pointIdentifier);
        }

        /// <summary>
        /// Filters by airport alone, returning every procedure, runway and point entry stored for
        /// it.
        /// </summary>
        public IEnumerable<IAdditionalProcedureDistance> GetAdditionalProcedureDistancesForAirport(IAirport airport)
        {
            var additionalProcedureDistanceList = AdditionalProcedureDistanceList().ToList();
            if (additionalProcedureDistanceList == null || !additionalProcedureDistanceList.Any())
                return new List<IAdditionalProcedureDistance>();

            return additionalProcedureDistanceList.Where(apd => apd.Airport.Equals(airport));
        }

        /// <summary>
        /// Returns a fresh list copy of the cache, or a new empty list when nothing is stored.
        /// </summary>
        public IEnumerable<IAdditionalProcedureDistance> GetAllAdditionalProcedureDistances()
        {
            var additionalProcedureDistanceList = AdditionalProcedureDistanceList().ToList();
            if (additionalProcedureDistanceList == null || !additionalProcedureDistanceList.Any())
                return new List<IAdditionalProcedureDistance>();

            return additionalProcedureDistanceList;
        }


        /// <summary>
        /// Removes every cached entry whose airport, procedure, runway and point all match item,
        /// and ignores the distance. All duplicates with those keys go. An item that matches
        /// nothing leaves the list unchanged, but the file is still rewritten.
        /// </summary>
        public void DeleteAdditionalDistance(IAdditionalProcedureDistance item)
        {
            if (AdditionalProcedureDistanceList() == null)
                return;

            lock (m_AdditionalProcedureDistanceLockObject)
            {
                // An entry is kept when any one of the four keys differs, which is the negation of
                // a full four-key match.
                var remainingList =
                    AdditionalProcedureDistanceList().Where(apd => !apd.Airport.Equals(item.Airport) ||
                                                                       apd.ProcedureIdentifier != item.ProcedureIdentifier ||
                                                                       !apd.Runway.Equals(item.Runway) ||
                                                                       apd.PointIdentifier != item.PointIdentifier).ToList();
                // The replacement is a List, which keeps the as-cast in UpdateAdditionalDistance
                // returning the live cache.
                m_AdditionalProcedureDistanceList = remainingList;

                // Saved inside the lock from the list just built, so the file receives exactly
                // that list.
                SaveXmlFile(xmlPath, remainingList);
            }


        }

        /// <summary>
        /// Upserts one entry and then writes the whole list to the file. For example, with (A, X,
        /// R, P, 5) stored, updating (A, X, R, P) to 8 changes that entry in place, while updating
        /// (A, X, R, Q) appends a second entry.
        /// </summary>
        public void UpdateAdditionalDistance(IAirport airport, string procedureIdentifier, IRunway runway, string pointIdentifier, double distance)
        {
            List<Entity.AdditionalProcedureDistance.AdditionalProcedureDistance> updatedList;
            // Seeds a one-entry list when no cache is available.
            if (AdditionalProcedureDistanceList() == null)
            {
                var apDistance = new Entity.AdditionalProcedureDistance.AdditionalProcedureDistance()
                {
                    Airport = airport,
                    ProcedureIdentifier = procedureIdentifier,
                    Runway = runway,
                    PointIdentifier = pointIdentifier,
                    Distance = distance
                };
                updatedList = new List<Entity.AdditionalProcedureDistance.AdditionalProcedureDistance>() { apDistance };
                m_AdditionalProcedureDistanceList = updatedList;
            }
            else
            {
                lock(m_AdditionalProcedureDistanceLockObject)
                {
                    // The cache is a List here, since ReadXmlFile, the delete path and the branch
                    // above all store one, so the edits below change the cached list in place.
                    updatedList = AdditionalProcedureDistanceList() as List<Entity.AdditionalProcedureDistance.AdditionalProcedureDistance>;
                    // Takes the first match only, so any later duplicates with the same keys keep
                    // their old distance.
                    var apDistance = updatedList.FirstOrDefault(apd => apd.Airport.Equals(airport) && apd.ProcedureIdentifier == procedureIdentifier && apd.Runway.Equals(runway) && apd.PointIdentifier == pointIdentifier);
                    if (apDistance == null)
                    {
                        apDistance = new Entity.AdditionalProcedureDistance.AdditionalProcedureDistance()
                        {
                            Airport = airport,
                            ProcedureIdentifier = procedureIdentifier,
                            Runway = runway,
                            PointIdentifier = pointIdentifier
                        };
                        updatedList.Add(apDistance);
                    }
                    apDistance.Distance = distance;
                }
                
            }
            
            // Taking the lock again keeps this file write from running at the same time as a write
            // from the delete or update paths.
            lock (m_AdditionalProcedureDistanceLockObject)
            {
                SaveXmlFile(xmlPath, updatedList);
            }
        }

        /// <summary>
        /// Lazy cache of the loaded entries; null means not yet loaded or invalidated.
        /// </summary>
        private IEnumerable<Entity.AdditionalProcedureDistance.AdditionalProcedureDistance> m_AdditionalProcedureDistanceList;
        /// <summary>
        /// Loads the file on the first call and returns the same cached list afterwards, until
        /// Clean or a file-change notification resets it. Only PelroVoException is translated, into
        /// an exception whose message carries the file path; other failures such as I/O errors
        /// propagate unchanged. A failed load leaves the cache null, so the next call tries again.
        /// </summary>
        public IEnumerable<Entity.AdditionalProcedureDistance.AdditionalProcedureDistance> AdditionalProcedureDistanceList()
        {
            try
            {
                if (m_AdditionalProcedureDistanceList == null)
                {
                    m_AdditionalProcedureDistanceList = ReadXmlFile(xmlPath);
                }
                return m_AdditionalProcedureDistanceList;
            }
            catch (Foundation.PelroVo.Exceptions.PelroVoException e)
            {
                throw new MAdditionalProcedureDistanceInvalidXmlDataException($@"Error occurred while loading Additional Procedure distance data from: {xmlPath}", e);
            }
        }

        /// <summary>
        /// Deserializes the whole document into the wrapper type and converts it. DTD processing is
        /// prohibited and no resolver is set, so a document with a DTD is refused and no external
        /// resources are fetched.
        /// </summary>
        private IEnumerable<Entity.AdditionalProcedureDistance.AdditionalProcedureDistance> ReadXmlFile(ASFileName fileName)
        {
            AdditionalProcedureDistances wrapper = null;
            XmlSerializer serializer = new XmlSerializer(typeof(AdditionalProcedureDistances));
            using (StreamReader stream = new StreamReader(fileName.Name))
            using (XmlReader reader = XmlReader.Create(stream, new XmlReaderSettings { DtdProcessing = DtdProcessing.Prohibit, XmlResolver = null }))
            {
                wrapper = (AdditionalProcedureDistances)serializer.Deserialize(reader);
            }

            return ConvertFromSerializedData(wrapper);
        }

        /// <summary>
        /// Rebuilds the wrapper from the given entries and writes it with a new StreamWriter, which
        /// replaces the previous file contents completely.
        /// </summary>
        private void SaveXmlFile(ASFileName fileName, IEnumerable<Entity.AdditionalProcedureDistance.AdditionalProcedureDistance> additionalProcedureDistances)
        {
            AdditionalProcedureDistances wrapper = new AdditionalProcedureDistances()
            {
                AdditionalProcedureCollection = ConvertToSerializableData(additionalProcedureDistances)
            };

            XmlSerializer serializer = new XmlSerializer(typeof(AdditionalProcedureDistances));
            using (StreamWriter stream = new StreamWriter(fileName.Name))
            {
                serializer.Serialize(stream, wrapper);
            }

        }

        /// <summary>
        /// Writes a document with an empty collection, which ConvertFromSerializedData reads back
        /// as an empty list.
        /// </summary>
        private void CreateNewFile(ASFileName fileName)
        {
            SaveXmlFile(fileName, new List<Entity.AdditionalProcedureDistance.AdditionalProcedureDistance>());
        }

        /// <summary>
        /// Flattens Airport and Runway to their Identifier strings; on load they are resolved back
        /// to objects through the navigation repository.
        /// </summary>
        private List<AdditionalProcedureDistanceData> ConvertToSerializableData(IEnumerable<Entity.AdditionalProcedureDistance.AdditionalProcedureDistance> additionalProcedureDistances)
        {
            List<AdditionalProcedureDistanceData> result = new List<AdditionalProcedureDistanceData>();
            if (additionalProcedureDistances == null || !additionalProcedureDistances.Any())
                return result;

            foreach (var additionalProcedureDistance in additionalProcedureDistances)
            {
                result.Add(new AdditionalProcedureDistanceData()
                {
                    Airport = additionalProcedureDistance.Airport.Identifier,
                    ProcedureIdentifier = additionalProcedureDistance.ProcedureIdentifier,
                    Runway = additionalProcedureDistance.Runway.Identifier,
                    PointIdentifier = additionalProcedureDistance.PointIdentifier,
                    Distance = additionalProcedureDistance.Distance
                }
                );
            }

            return result;
        }

        /// <summary>
        /// Rebuilds entities, checking each entry in a fixed order: a null entry is skipped
        /// silently, then the airport, runway, procedure identifier, point identifier and distance
        /// are checked. The first failed check logs at debug level and skips the entry, so bad rows
        /// never make loading fail. Saving writes only the cached list, so skipped rows vanish from
        /// the file at the next update or delete.
        /// </summary>
        private IEnumerable<Entity.AdditionalProcedureDistance.AdditionalProcedureDistance> ConvertFromSerializedData(AdditionalProcedureDistances wrapper)
        {
            var result = new List<Entity.AdditionalProcedureDistance.AdditionalProcedureDistance>();
            if (wrapper == null || wrapper.AdditionalProcedureCollection == null || !wrapper.AdditionalProcedureCollection.Any())
                return result;

            foreach (var additionalProcedureDistanceData in wrapper.AdditionalProcedureCollection)
            {

                if(additionalProcedureDistanceData != null)
                {
                    IAirport airport = GetAirport(additionalProcedureDistanceData.Airport);
                    if (airport == null)
                    {
                        m_logger.DebugFormat("Error loading AdditionalProcedureDistances - Airport: {0} not found", additionalProcedureDistanceData.Airport);
                    }
                    else
                    {
                        // The runway is looked up on the resolved airport, so a runway identifier
                        // only counts if that airport lists it.
                        IRunway runway = GetRunway(airport, additionalProcedureDistanceData.Runway);
                        if (runway == null)
                        {
                            m_logger.DebugFormat("Error loading AdditionalProcedureDistances - Runway: {0} not found", additionalProcedureDistanceData.Runway);
                        }
                        else if (string.IsNullOrEmpty(additionalProcedureDistanceData.ProcedureIdentifier))
                        {
                            m_logger.DebugFormat("Error loading AdditionalProcedureDistances - ProcedureIdentifier: {0} not found", additionalProcedureDistanceData.ProcedureIdentifier);
                        }
                        else if (string.IsNullOrEmpty(additionalProcedureDistanceData.PointIdentifier))
                        {
                            m_logger.DebugFormat("Error loading AdditionalProcedureDistances - PointIdentifier: {0} not found", additionalProcedureDistanceData.PointIdentifier);
                        }
                        else if (!IsValidNumber(additionalProcedureDistanceData.Distance))
                        {
                            m_logger.DebugFormat("Error loading AdditionalProcedureDistances - Distance valie: {0} is not a valid number", additionalProcedureDistanceData.Distance);
                        }
                        else
                        {
                            result.Add(new Entity.AdditionalProcedureDistance.AdditionalProcedureDistance()
                            {
                                Airport = airport,
                                ProcedureIdentifier = additionalProcedureDistanceData.ProcedureIdentifier,
                                Runway = runway,
                                PointIdentifier = additionalProcedureDistanceData.PointIdentifier,
                                Distance = additionalProcedureDistanceData.Distance
                            }
                            );
                        }
                    }
                } 
            }

            return result;
        }

        /// <summary>
        /// Checks only the upper bound: 150 and 200 pass, while 200.1 fails.
        /// </summary>
        private bool IsValidNumber(double distance)
        {
            if (distance > MaxAdditionalDistance)
                return false;

            return true;
        }

        /// <summary>
        /// Searches all repository airports linearly for an exact, case-sensitive identifier match.
        /// It returns null for an empty identifier or when no repository was resolved.
        /// </summary>
        private IAirport GetAirport(string airportICAOIdentifier)
        {
            if (string.IsNullOrEmpty(airportICAOIdentifier))
                return null;

            if (m_NAVRepo == null)
                return null;

            return m_NAVRepo.Airports.FirstOrDefault(a => a.Identifier == airportICAOIdentifier);
        }
        /// <summary>
        /// Returns the first runway whose identifier matches exactly, or null when the airport, its
        /// runway list or the identifier is missing or empty.
        /// </summary>
        private IRunway GetRunway(IAirport airport, string runwayIdentifier)
        {
            if (airport == null || airport.Runways == null || string.IsNullOrEmpty(runwayIdentifier))
                return null;

            var runways = airport.Runways;
            if (runways == null || !runways.Any())
                return null;

            return runways.FirstOrDefault(r => r.Identifier == runwayIdentifier);
        }

        #endregion

        #region IMChangeTracker Members

        public event EventHandler DataChanged;

        /// <summary>
        /// Copies the delegate to a local before the null check, so a subscriber that removes
        /// itself in between cannot cause a null invocation.
        /// </summary>
        protected virtual void OnDataChanged(EventArgs e)
        {
            EventHandler handler = DataChanged;

            if (handler != null)
            {
                handler(this, e);
            }
        }

        /// <summary>
        /// Drops the cache before notifying, so subscribers that query in their handler get data
        /// reread from the file.
        /// </summary>
        private void ReloadStrategy_DataChanged(object sender, EventArgs e)
        {
            m_AdditionalProcedureDistanceList = null;
            OnDataChanged(new EventArgs());
        }

        /// <summary>
        /// Clean 'em up
        /// </summary>
        public void Clean()
        {
            // Only invalidates the cache: the file is left untouched, no DataChanged event is
            // raised, and the next access rereads the file.
            m_AdditionalProcedureDistanceList = null;
        }

        /// <summary>
        /// The constructor subscribes to the instance it creates, so a strategy assigned later
        /// through this setter has no handler attached here.
        /// </summary>
        public IMDataReloadStrategy ReloadStrategy { get; set; }
        /// <summary>
        /// Repository resolved at construction; when it is null, every airport lookup returns null.
        /// </summary>
        private global::SelnoTix.NavigationDatabase.Route.NavigationRepository m_NAVRepo;

        #endregion
    }
}
