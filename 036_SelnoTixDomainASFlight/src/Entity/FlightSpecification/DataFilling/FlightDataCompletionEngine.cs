/*
 * Keeps a registry of flight data fillers, at most one per FillerDataTypes value, and runs them
 * against a flight specification and an optional flight log. SetupDefaultFillers and AddFiller
 * build fillers through the CreateFiller factory; a failed construction caught by a factory is
 * logged, reported through DataLoadError and left unregistered. FillData, PreFillData and
 * PostFillData each run only the registered fillers whose FillerFunctionType is None, Pre or Post
 * respectively. GetAndFillData runs a single filler by type, whatever its function type, after
 * handing it a special data handler.
 */
namespace SelnoTix.Domain.ASFlight.Entity.FlightSpecification.DataFilling
{
    using ASConfiguration;
    using SelnoTix.Utility.ASErrorHandling;
    using global::ASInterfaces.UserInterfaces;
    using SelnoTix.Domain.ASLocation;
    using SelnoTix.Domain.ASFlight.FlightSpecification;
    using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
    using System.Collections.Generic;
    using System.Linq;

    /// <summary>
    /// A data filler engine.
    /// </summary>
    public class FlightDataCompletionEngine : IFlightDataFiller
    {
        /// <summary>
        /// One logger shared by all engines; the factory methods write construction failures to it
        /// as warnings before raising DataLoadError.
        /// </summary>
        private static ASLog s_Log = ASLogManager.Instance.GetLogger(typeof(FlightDataCompletionEngine));
        /// <summary>
        /// User passed to every filler constructor that takes one; its current account also picks
        /// the shared corporate location for fuel policies.
        /// </summary>
        private IUser m_User;
        /// <summary>
        /// Registry keyed by data type. AddFiller never overwrites an entry and never stores null,
        /// so a type's filler is replaced only by RemoveFiller followed by AddFiller.
        /// </summary>
        private Dictionary<FillerDataTypes, IFlightDataFiller> m_Fillers = new Dictionary<FillerDataTypes, IFlightDataFiller>();

        /// <summary>
        /// Returns always FillerFunctionTypes.None.
        /// Call the Pre and Post filler functions independently.
        /// </summary>
        public FillerFunctionTypes FillerFunctionType { get { return FillerFunctionTypes.None; } }

        /// <summary>
        /// Initializes a new instance of the <see cref="FlightDataCompletionEngine"/> class.
        /// </summary>
        /// <param name="user">specifies the user.</param>
        public FlightDataCompletionEngine(IUser user)
        {
            m_User = user;
        }

        /// <summary>
        /// Performs the default loading of data for example standard alternates, aircraft configuratio etc.
        /// </summary>
        /// <param name="flightSpec">specifies the flight specification</param>
        /// <param name="flightLog">specifies the flight log.</param>
        public void FillData(IEFlightSpecification flightSpec, IFlightLog flightLog = null)
        {
            // Runs fillers in the dictionary's enumeration order, which Dictionary does not
            // promise to match the order used in SetupDefaultFillers. A filler that needs another
            // filler's output cannot rely on running after it. Exceptions thrown by a filler are
            // not caught here and end the pass.
            foreach (IFlightDataFiller filler in m_Fillers.Values)
            {
                if (filler != null && filler.FillerFunctionType == FillerFunctionTypes.None)
                {
                    filler.FillData(flightSpec, flightLog);
                }
            }
        }

        /// <summary>
        /// This method fills the flight specification with the filler that are set to FillerFunctionType.Pre
        /// before the aircraft configuration is loaded.
        /// </summary>
        /// <param name="flightSpec">specifies the flight specification.</param>
        /// <param name="flightLog">specifies the flight log.</param>
        public void PreFillData(IEFlightSpecification flightSpec, IFlightLog flightLog = null)
        {
            foreach (IFlightDataFiller filler in m_Fillers.Values)
            {
                // Only fillers present in m_Fillers take part, so a type removed by RemoveFiller
                // or whose creation failed is silently absent from this pass.
                if (filler != null && filler.FillerFunctionType == FillerFunctionTypes.Pre)
                {
                    filler.FillData(flightSpec, flightLog);
                }
            }
        }

        /// <summary>
        /// This method fills the flight specification with the filler that are set to FillerFunctionType.Post, 
        /// and should be called after the aircraft configuration is loaded.
        /// </summary>
        /// <param name="flightSpec">specifies the flight specification.</param>
        /// <param name="flightLog">specifies the flight log.</param>
        public void PostFillData(IEFlightSpecification flightSpec, IFlightLog flightLog = null)
        {
            foreach (IFlightDataFiller filler in m_Fillers.Values)
            {
                // Same selection as PreFillData, but for Post. flightLog is passed through as
                // given, so fillers that use the log see null when the caller omits it.
                if (filler != null && filler.FillerFunctionType == FillerFunctionTypes.Post)
                {
                    filler.FillData(flightSpec, flightLog);
                }
            }
        }

        /// <summary>
        /// Gets data that is not normally retrieved after flight specification is created initially. 
        /// </summary>
        /// <param name="type">specifies the type of data to add.</param>
        /// <param name="flightSpec">specifies a reference to the flight specification that data will be filled into and possibly read.</param>
        /// <param name="flightLog">specifies a reference to the flight log.</param>
        /// <param name="iHandler">specifies a handler that is used by the filler to handled special data.</param>
        public void GetAndFillData(FillerDataTypes type, IEFlightSpecification flightSpec, IFlightLog flightLog = null, IEFlightDataFillerHandler iHandler = null)
        {
            IFlightDataFiller filler = null;

            // A registered filler is reused. Otherwise a new one is built for this call only and
            // not added to the registry, so it is rebuilt on every call and any construction error
            // is raised each time.
            if (m_Fillers.ContainsKey(type))
            {
                filler = m_Fillers[type];
            }
            else
            {
                // CreateFiller throws for a type with no case in its switch, and that exception
                // leaves this method.
                filler = CreateFiller(type);
            }

            // A null filler from a failed construction means nothing is filled. The handler is
            // stored through a cast to FlightDataFillerBase, so every filler reaching here must
            // derive from it. On a registered filler the handler stays set until the next
            // GetAndFillData call replaces it, null included.
            if (filler != null)
            {
                ((FlightDataFillerBase)filler).SpecialDataHandler = iHandler;
                filler.FillData(flightSpec, flightLog);
            }
        }

        /// <summary>
        /// Removes a filler.
        /// </summary>
        /// <param name="type">specifies the filler.</param>
        public void RemoveFiller(FillerDataTypes type)
        {
            if (m_Fillers.ContainsKey(type))
            {
                m_Fillers.Remove(type);
            }
        }

        /// <summary>
        /// Adds a filler.
        /// </summary>
        /// <param name="type">specifies the filler.</param>
        public void AddFiller(FillerDataTypes type)
        {
            // The presence check comes first so that no filler is constructed, and no
            // DataLoadError raised, for a type already registered. A failed construction returns
            // null and registers nothing, so a later call tries again.
            if (!m_Fillers.ContainsKey(type))
            {
                IFlightDataFiller filler = CreateFiller(type);

                if (filler != null)
                {
                    AddFiller(type, filler);
                }
            }
        }

        /// <summary>
        /// Adds a filler. Overidable filler
        /// </summary>
        /// <param name="dataType">specifies the datatype i.e DataTypes</param>
        /// <param name="filler">The filler</param>
        public void AddFiller(FillerDataTypes dataType, IFlightDataFiller filler)
        {
            // Lets callers register their own filler for a type, but only while the type is free;
            // to replace a default, call this before SetupDefaultFillers or remove the default
            // first.
            if (filler != null && !m_Fillers.ContainsKey(dataType))
            {
                m_Fillers.Add(dataType, filler);
            }
        }

        /// <summary>
        /// Sets the user setting data from the repository used by all for default flight specifications
        /// </summary>
        /// <param name="flightSpec">specifies the flight specification.</param>
        /// <param name="flightLog">specifies the flight log.</param>
        public void SetUserSettingsData(EFlightSpecification flightSpec, IFlightLog flightLog = null)
        {
            // Built fresh on each call and never registered, so it runs regardless of the registry
            // and of RemoveFiller.
            FlightSpecificationUserSettingsFiller filler = new FlightSpecificationUserSettingsFiller(m_User);
            filler.FillData(flightSpec, flightLog);
        }
        /// <summary>
        /// Adds the default fillers.
        /// </summary>
        public void SetupDefaultFillers()
        {
            // Registers nineteen types; CSVDataFiller and FlightRouteFiller are left out and must
            // be added or requested explicitly. Types already present, such as those registered
            // earlier with a custom filler, keep that filler, and repeating the call adds nothing.
            // When a factory catches a failure and returns null, that type stays unregistered
            // while the later types are still added.
            AddFiller(FillerDataTypes.FuelPolicy);
            AddFiller(FillerDataTypes.StandardAlternate); 
            AddFiller(FillerDataTypes.AircraftConfiguration);
            AddFiller(FillerDataTypes.FuelRules);
            AddFiller(FillerDataTypes.AircraftSettings);
            AddFiller(FillerDataTypes.Crew);
            AddFiller(FillerDataTypes.Fuel);
            AddFiller(FillerDataTypes.ATCRemark);
            AddFiller(FillerDataTypes.CallSign);
            AddFiller(FillerDataTypes.EnrouteAlternate);
            AddFiller(FillerDataTypes.Taxi);
            AddFiller(FillerDataTypes.Adequate);
            AddFiller(FillerDataTypes.Email);
            AddFiller(FillerDataTypes.AddInfo);
            AddFiller(FillerDataTypes.AptData);
            AddFiller(FillerDataTypes.Mel);
            AddFiller(FillerDataTypes.FuelStatistics);
            AddFiller(FillerDataTypes.ChangeAircraftSettings);
            AddFiller(FillerDataTypes.Mainlog);
        }

        /// <summary>
        /// This event is raized by filler classes if something goes wrong during the retrieving of filling data.
        /// </summary>
        public event FillerDataLoadingErrorHandler DataLoadError;

        /// <summary>
        /// Sends the engine itself as sender; with no subscribers the error is recorded only by the
        /// preceding log warning.
        /// </summary>
        private void RaiseDataLoadError(FillerDataTypes dataType, string error)
        {
            if (DataLoadError != null)
            {
                DataLoadError(this, new FillingErrorEventArgs{ DataType = dataType, Message = error });
            }
        }

        /// <summary>
        /// Maps a data type to a new filler. Subclasses can override it to supply their own
        /// fillers, and an override applies both to AddFiller(type) and to unregistered types
        /// requested through GetAndFillData. Types without a case throw System.Exception.
        /// </summary>
        protected virtual IFlightDataFiller CreateFiller(FillerDataTypes type)
        {
            IFlightDataFiller filler = null;

            switch (type)
            {
                case FillerDataTypes.AircraftConfiguration:
                    filler = CreateDefaultAircraftConfigurationFiller();
                    break;
                case FillerDataTypes.FuelPolicy:
                    filler = CreateFuelPolicyFiller();
                    break;
                case FillerDataTypes.AircraftSettings:
                    filler = CreateAircraftDependentSettingsFiller();
                    break;
                case FillerDataTypes.StandardAlternate:
                    filler = CreateStandardAlternateFiller();
                    break;
                case FillerDataTypes.Crew:
                    filler = CreateCrewFiller();
                    break;
                case FillerDataTypes.Fuel:
                    filler = CreateFuelFiller();
                    break;
                case FillerDataTypes.ATCRemark:
                    filler = CreateStandardRemarkFiller();
                    break;
                case FillerDataTypes.CallSign:
                    filler = CreateCallSignFiller();
                    break;
                case FillerDataTypes.EnrouteAlternate:
                    filler = CreateEnrouteAlternateFiller();
                    break;
                case FillerDataTypes.Taxi:
                    filler = CreateTaxiFiller();
                    break;
                case FillerDataTypes.Adequate:
                    filler = CreateAdequateAirportFiller();
                    break;
                case FillerDataTypes.Email:
                    filler = CreateEmailDataFiller();
                    break;
                case FillerDataTypes.AddInfo:
                    filler = CreateAddInfoDataFiller();
                    break;
                case FillerDataTypes.AptData:
                    filler = CreateAptDataFiller();
                    break;
                case FillerDataTypes.Mainlog:
                    filler = CreateMainlogDataFiller();
                    break;
                case FillerDataTypes.Mel:
                    filler = CreateMelDataFiller();
                    break;
                case FillerDataTypes.FuelRules:
                    filler = CreateFuelRulesDataFiller();
                    break;
                case FillerDataTypes.FuelStatistics:
                    filler = CreateFuelStatisticsDataFiller();
                    break;
                case FillerDataTypes.ChangeAircraftSettings:
                    filler = CreateChangeAircraftSettingsFiller();
                    break;
                case FillerDataTypes.CSVDataFiller:
                    // These two are constructed directly, without the try/catch used by the
                    // factory methods, so any exception from their constructors propagates to the
                    // caller.
                    filler = new CSVDataFiller(m_User);
                    break;
                case FillerDataTypes.FlightRouteFiller:
                    filler = new FlightRouteFiller(m_User);
                    break;
                default:
                    throw new System.Exception("Unknown default data type");
            }

            return filler;
        }

        /// <summary>
        /// Only exceptions thrown while constructing the filler are caught; FillData runs later,
        /// and its failures are not handled here. The null return tells AddFiller and
        /// GetAndFillData to skip the type.
        /// </summary>
        private IFlightDataFiller CreateDefaultAircraftConfigurationFiller()
        {
            try
            {
                return new DefaultAircraftConfigurationFiller(m_User);
            }
            catch (System.Exception ex)
            {
                string error = "Failed to load default aircraft configuration data";
                s_Log.Warning(error, ex);
                RaiseDataLoadError(FillerDataTypes.AircraftConfiguration, error);
                return null;
            }
        }

        private IFlightDataFiller CreateFuelPolicyFiller()
        {
            try
            {
                 // Loads the shared corporate fuel policies now and keeps only the
                 // EFuelPolicySpecification entries in a list, so a registered matcher keeps the
                 // policies as they were when it was created. Only
                 // ASFlightFuelSpecificationLoadException is caught; any other exception leaves
                 // CreateFiller.
                 return (IFlightDataFiller)new EFuelPolicyMatcher(EApplication.UserInstance(m_User).StandardFuelPolicyManager.GetRepository(new MSharedCorporateLocation(m_User.CurrentAccount)).OfType<EFuelPolicySpecification>().ToList<EFuelPolicySpecification>());
            }
            catch (ASFlightFuelSpecificationLoadException ex)
            {
                string error = "Failed to load standard fuel policies";
                s_Log.Warning(error, ex);
                RaiseDataLoadError(FillerDataTypes.FuelPolicy, error);
                return null;
            }
        }

        private IFlightDataFiller CreateAircraftDependentSettingsFiller()
        {
            // No user is passed and no exception is caught here; this filler reports its own
            // loading errors through its DataLoadError event, which is forwarded to the engine's
            // event.
            AircraftDependentSettingsFiller aircraftDependentSettingsFiller =  new AircraftDependentSettingsFiller();

            aircraftDependentSettingsFiller.DataLoadError += new FillerDataLoadingErrorHandler(FillerOnDataLoadError);

            return aircraftDependentSettingsFiller;
        }


        /// <summary>
        /// Re-raises with the original sender and arguments, so subscribers see the inner filler as
        /// sender, whereas RaiseDataLoadError sends the engine.
        /// </summary>
        private void FillerOnDataLoadError(object sender, FillingErrorEventArgs args)
        {
            if (DataLoadError != null)
            {
                DataLoadError.Invoke(sender, args);
            }
        }
        
        private IFlightDataFiller CreateStandardAlternateFiller()
        {
            try
            {
                return new StandardAlternateDataFiller(m_User);
            }
            catch (System.Exception ex)
            {
                string error = "Failed to load standard alternate data";
                s_Log.Warning(error, ex);
                RaiseDataLoadError(FillerDataTypes.StandardAlternate, error);
                return null;
            }
        }

        /// <summary>
        /// Same guard as the factories above, written with a variable that stays null on failure.
        /// The remaining factories follow this form and differ only in the filler built, the
        /// message and the data type reported.
        /// </summary>
        private IFlightDataFiller CreateFuelRulesDataFiller()
        {
            IFlightDataFiller filler = null;

            try
            {
                filler = new FuelRulesDataFiller(m_User);
            }
            catch (System.Exception ex)
            {
                string error = "Failed to load FuelRules data";
                s_Log.Warning(error, ex);
                RaiseDataLoadError(FillerDataTypes.FuelRules, error);
            }

            return filler;
        }

        private IFlightDataFiller CreateMelDataFiller()
        {
            IFlightDataFiller filler = null;

            try
            {
                filler = new MelDataFiller(m_User);
            }
            catch (System.Exception ex)
            {
                string error = "Failed to load Mel data";
                s_Log.Warning(error, ex);
                RaiseDataLoadError(FillerDataTypes.Mel, error);
            }

            return filler;
        }

        private IFlightDataFiller CreateFuelStatisticsDataFiller()
        {
            IFlightDataFiller filler = null;

            try
            {
                filler = new FuelStatisticsDataFiller(m_User);
            }
            catch (System.Exception ex)
            {
                string error = "Failed to load FuelStatistics data";
                s_Log.Warning(error, ex);
                RaiseDataLoadError(FillerDataTypes.FuelStatistics, error);
            }

            return filler;
        }

        private IFlightDataFiller CreateChangeAircraftSettingsFiller()
        {
            IFlightDataFiller filler = null;

            try
            {
                filler = new ChangeAircraftSettingsFiller(m_User);
            }
            catch (System.Exception ex)
            {
                string error = "Failed to load ChangeAircraftSettings";
                s_Log.Warning(error, ex);
                RaiseDataLoadError(FillerDataTypes.ChangeAircraftSettings, error);
            }
            return filler;
        }

        private IFlightDataFiller CreateMainlogDataFiller()
        {
            IFlightDataFiller filler = null;

            try
            {
                filler = new MainlogDataFiller(m_User);
            }
            catch (System.Exception ex)
            {
                string error = "Failed to load Mainlog data";
                s_Log.Warning(error, ex);
                RaiseDataLoadError(FillerDataTypes.Mainlog, error);
            }

            return filler;
        }

        /// <summary>
        /// EmailDataFiller's constructor sets FunctionType to Manual, while the engine's batch
        /// passes select only None, Pre and Post fillers; GetAndFillData runs a filler of any type.
        /// </summary>
        private IFlightDataFiller CreateEmailDataFiller()
        {
            IFlightDataFiller filler = null;

            try
            {
                filler = new EmailDataFiller(m_User);
            }
            catch (System.Exception ex)
            {
                string error = "Failed to load EMAIL data";
                s_Log.Warning(error, ex);
                RaiseDataLoadError(FillerDataTypes.Email, error);
            }

            return filler;
        }

        private IFlightDataFiller CreateAddInfoDataFiller()
        {
            IFlightDataFiller filler = null;

            try
            {
                filler = new AddInfoDataFiller(m_User);
            }
            catch (System.Exception ex)
            {
                string error = "Failed to load ADDINFO data";
                s_Log.Warning(error, ex);
                RaiseDataLoadError(FillerDataTypes.AddInfo, error);
            }

            return filler;
        }

        private IFlightDataFiller CreateAptDataFiller()
        {
            IFlightDataFiller filler = null;

            try
            {
                filler = new AptDataDataFiller(m_User);
            }
            catch (System.Exception ex)
            {
                string error = "Failed to load APTDATA data";
                s_Log.Warning(error, ex);
                RaiseDataLoadError(FillerDataTypes.AptData, error);
            }

            return filler;
        }

        private IFlightDataFiller CreateAdequateAirportFiller()
        {
            IFlightDataFiller filler = null;

            try
            {
                filler = new AdequateAirportDataFiller(m_User);
            }
            catch (System.Exception ex)
            {
                string error = "Failed to load AdequateAirport data";
                s_Log.Warning(error, ex);
                RaiseDataLoadError(FillerDataTypes.Adequate, error);
            }

            return filler;
        }

        private IFlightDataFiller CreateTaxiFiller()
        {
            IFlightDataFiller filler = null;

            try
            {
                filler = new TaxiDataFiller(m_User);
            }
            catch (System.Exception ex)
            {
                string error = "Failed to load taxi data";
                s_Log.Warning(error, ex);
                RaiseDataLoadError(FillerDataTypes.Taxi, error);
            }

            return filler;
        }

        /// <summary>
        /// CrewDataFiller's constructor only stores the user and sets its function type, so the
        /// repository lookups it makes happen in FillData, outside this try block.
        /// </summary>
        private IFlightDataFiller CreateCrewFiller()
        {
            IFlightDataFiller filler = null;

            try
            {
                filler = new CrewDataFiller(m_User);
            }
            catch (System.Exception ex)
            {
                string error = "Failed to load crew data";
                s_Log.Warning(error, ex);
                RaiseDataLoadError(FillerDataTypes.Crew, error);
            }

            return filler;
        }

        private IFlightDataFiller CreateFuelFiller()
        {
            IFlightDataFiller filler = null;

            try
            {
                filler = new FuelDataFiller(m_User);
            }
            catch (System.Exception ex)
            {
                string error = "Failed to load Fuelprices used to calculate Gain/Loss";
                s_Log.Warning(error, ex);
                RaiseDataLoadError(FillerDataTypes.Fuel, error);
            }

            return filler;
        }

        private IFlightDataFiller CreateStandardRemarkFiller()
        {
            IFlightDataFiller filler = null;

            try
            {
                filler = new ATCRemarkDataFiller(m_User);
            }
            catch (System.Exception ex)
            {
                string error = "Failed to load ATC remarks";
                s_Log.Warning(error, ex);
                RaiseDataLoadError(FillerDataTypes.ATCRemark, error);
            }

            return filler;
        }

        /// <summary>
        /// ATCCallsignDataFiller's constructor only stores the user; the call sign manager is
        /// fetched inside FillData on every run.
        /// </summary>
        private IFlightDataFiller CreateCallSignFiller()
        {
            IFlightDataFiller filler = null;

            try
            {
                filler = new ATCCallsignDataFiller(m_User);
            }
            catch (System.Exception ex)
            {
                string error = "Failed to load callsigns";
                s_Log.Warning(error, ex);
                RaiseDataLoadError(FillerDataTypes.CallSign, error);
            }

            return filler;
        }

        /// <summary>
        /// EnrouteAlternateDataFiller does nothing unless a handler has been set on it, which
        /// GetAndFillData does through SpecialDataHandler.
        /// </summary>
        private IFlightDataFiller CreateEnrouteAlternateFiller()
        {
            IFlightDataFiller filler = null;

            try
            {
                filler = new EnrouteAlternateDataFiller(m_User);
            }
            catch (System.Exception ex)
            {
                string error = "Failed to load enroute alternates";
                s_Log.Warning(error, ex);
                RaiseDataLoadError(FillerDataTypes.EnrouteAlternate, error);
            }

            return filler;
        }

        public delegate void DataLoadingErrorHandler(object sender, DataLoadErrorEventArgs error);
    }
}
