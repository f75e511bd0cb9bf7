/*
 * Reads a semicolon-separated standard fuel CSV from a given directory and turns each usable row
 * into an EFuelPolicySpecification, resolving aircraft through an aircraft repository and airports
 * through an airport manager. The constructor checks the path, sets up a file-change reload
 * strategy whose event is re-raised as DataChanged, and stores the repository, the airport manager
 * and the extra-fuel-time flag. Nothing is cached, so every GetFuelPolicySpecifications or
 * GetAllData call reopens and parses the whole file. For each row, loadPolicy runs first, then a
 * row filter, then the aircraft, airport, weekday and flight number loaders. A static
 * IntegrityCheck compares template and configuration files through a column mapping built from the
 * same static repository and airport manager.
 */
namespace SelnoTix.Domain.ASFlight.Mediator
{
    using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
    using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
    using SelnoTix.Domain.ASInterfaces.Enums;
    using global::ASInterfaces.ManagerInterfaces;
    using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.DataReload;
    using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
    using SelnoTix.Domain.Aircraft;
    using SelnoTix.Domain.Airport;
    using SelnoTix.Domain.DataReloadStrategies;
    using SelnoTix.Domain.ASLocation.Locator;

    using SelnoTix.Foundation.PelroVo;
    using SelnoTix.NavigationDatabase.Interfaces;
    using SelnoTix.Utility.ASErrorHandling;
    using SelnoTix.Utility.ASIoUtility;
    using SelnoTix.Utility.ASUnits.ASMass;

    using SelnoTix.Utility.ASGenericConverters;

    using ConfigurationUtilities;

    using ASConfiguration;

    using global::ASInterfaces.UserInterfaces;

    using LumenWorks.Framework.IO.Csv;

    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Linq;

    public class MCSVFuelPolicySpecificationAdapter : IMFuelPolicySpecificationAdapter
    {
        /// <summary>
        /// Static, yet assigned only by the constructor, so every instance shares it and the last
        /// constructed instance decides what loadAircraftField and the static CreateCsvMapping use;
        /// before any construction it is null.
        /// </summary>
        private static IMAircraftRepository aircraftRepo;
        /// <summary>
        /// Shared the same way as aircraftRepo; it is used both for per-row airport lookups and for
        /// the airport converters in CreateCsvMapping.
        /// </summary>
        private static IAirportManager airportManagerInstance;
        /// <summary>
        /// Read once from the user's feature configuration in the constructor; when true, a
        /// non-empty time field (column 17) takes priority over every numeric policy column in
        /// loadPolicy.
        /// </summary>
        private bool extraFuelTimeOn;
        private const string StdfuelCsvFilename = "stdfuel.csv";
        private static ASLog s_log = ASLogManager.Instance.GetLogger(typeof(MCSVFuelPolicySpecificationAdapter));
        private ASFileName m_Filename;

        /// <summary>
        /// Fails fast with ASFlightFuelSpecificationLoadException when the combined path is
        /// malformed or the file does not exist, so a built instance always starts with an existing
        /// stdfuel.csv.
        /// </summary>
        public MCSVFuelPolicySpecificationAdapter(string Directory, IUser user)
        {
            m_Filename = new ASFileName(Path.Combine(Directory, StdfuelCsvFilename));

            if (!m_Filename.IsWellFormed)
            {
                throw new ASFlightFuelSpecificationLoadException(new FormatException(string.Format("Filename {0} not wellformed", m_Filename.Name)));
            }

            if (!m_Filename.Exists)
            {
                throw new ASFlightFuelSpecificationLoadException(new FileNotFoundException(string.Format("{0} not found, directory path was: {1}", m_Filename.FileName, m_Filename.Name)));
            }

            // The strategy watches this file; its DataChanged is forwarded through
            // ReloadStrategy_DataChanged so subscribers can call GetFuelPolicySpecifications again
            // and get a fresh parse.
            ReloadStrategy = new MFileChangedDataReloadStrategy(m_Filename);
            ReloadStrategy.DataChanged += new EventHandler(ReloadStrategy_DataChanged);
            aircraftRepo = ASConfiguration.EApplication.UserInstance(user).AircraftManager.GetAircraftRepository();
            airportManagerInstance = AirportManager.GetInstance(DateTime.UtcNow, user);
            extraFuelTimeOn = ConfigurationHelper.GetConfiguration(user).Features.ExtraFuelTimeOnBool;
        }

        #region Interface methods

        public List<EFuelPolicySpecification> GetFuelPolicySpecifications()
        {
            return loadAllFuelPolicySpecs();
        }

        /// <summary>
        /// Reads the file row by row and keeps only rows that pass both the policy filter and
        /// aircraft resolution; rows failing either are logged as warnings and skipped rather than
        /// stopping the load.
        /// </summary>
        private List<EFuelPolicySpecification> loadAllFuelPolicySpecs()
        {
            List<EFuelPolicySpecification> ret = new List<EFuelPolicySpecification>();

            // With hasHeaders set to true, the first line is taken as column headers and ';' is
            // the delimiter. The file is opened outside the try below, so an error while opening
            // it is not wrapped in ASFlightFuelSpecificationLoadException.
            using (CachedCsvReader csvReader = new CachedCsvReader(new StreamReader(new FileStream(m_Filename.Name, FileMode.Open, FileAccess.Read, FileShare.Read)), true, ';'))
            {
                try
                {
                    var lineNo = 1;
                    while (csvReader.ReadNextRecord())
                    {
                        lineNo++;
                        // The count comes from the header row, not from the current record, so the
                        // check gives the same result for every row and throws before anything is
                        // parsed if the header has fewer than 19 columns.
                        var fieldCount = csvReader.GetFieldHeaders().Count();
                        if (fieldCount < 19)
                        {
                            throw new Exception(string.Format("'{0}' -  Missing columns - Readed '{1}' - Expected '{2}'", StdfuelCsvFilename, fieldCount, 19));
                        }

                        EFuelPolicySpecification data = new EFuelPolicySpecification();
                        loadPolicy(csvReader, data);
                        // A row is kept only if it produced some policy content: a non-zero value,
                        // a time value, company fuel, a comment, or a Fixed or PerHour next-leg
                        // setting. When loadPolicy returns early on conflicting columns, only
                        // Comment is set, so such a row is kept only through a non-empty comment.
                        if (data.Value != 0 || !string.IsNullOrEmpty(data.ValueTime) || (data.CompanyFuel != 0 || !string.IsNullOrEmpty(data.Comment) || data.NextLegFuelPolicy == NextLegFuelPolicySettings.Fixed || data.NextLegFuelPolicy == NextLegFuelPolicySettings.PerHour))
                        {
                            // A false result means aircraft types were given but none matched the
                            // repository, so the row is logged and dropped before its airports,
                            // weekdays or flight number are read.
                            if (loadAircraftField(csvReader, data))
                            {
                                loadDepAndDestAirportFields(csvReader, data);
                                loadWeekdayField(csvReader, data);
                                loadFlightNumberField(csvReader, data);
                                ret.Add(data);
                            }
                            else
                            {
                                var aircraftType = csvReader[0];
                                if (string.IsNullOrEmpty(aircraftType))
                                {
                                    aircraftType = "???";
                                }
                                s_log.WarningFormat("Ignoring standard fuel line in CSV since line contains only aircraft types ({0}) which could not be recognized", aircraftType);
                            }
                        }
                        else
                        {
                            s_log.WarningFormat("Unable to parse policy in {0} for line <{1}>: {2}", StdfuelCsvFilename, lineNo, GetLineData(csvReader));
                        }

                    }
                }
                catch (Exception e)
                {
                    throw new ASFlightFuelSpecificationLoadException("Error during fuel policy load", e);
                }
            }

            // The list is returned in reverse file order, so the last valid row in the CSV comes
            // first.
            ret.Reverse();
            return ret;
        }


        /// <summary>
        /// Rebuilds the current record as a ';'-joined string for the warning log by looking up
        /// each header's field index; for fields "A320", "", "X" it yields "A320;;X".
        /// </summary>
        private string GetLineData(CachedCsvReader reader)
        {
            string lineData = "";
            var fieldHeaders = reader.GetFieldHeaders();
            reader.GetFieldIndex(fieldHeaders[0]);
            foreach (var header in fieldHeaders)
            {
                lineData += ((string.IsNullOrEmpty(lineData)) ? "" : ";") + reader[reader.GetFieldIndex(header)];
            }
            return lineData;
        }

        /// <summary>
        /// Parses column 6 as a double in pounds; a blank field leaves TrafficLoad unset and an
        /// unparsable one throws.
        /// </summary>
        private void loadTrafficLoad(CachedCsvReader reader, EFuelPolicySpecification policySpec)
        {

            var trafficLoadField = reader[6];

            if (!string.IsNullOrWhiteSpace(trafficLoadField))
            {
                double trafficLoad = 0;
                if (double.TryParse(trafficLoadField, out trafficLoad))
                {
                    ASMass mass = ASMass.Create<Pound>(trafficLoad);
                    policySpec.TrafficLoad = mass;
                }
                else
                {
                    throw new ASFlightFuelSpecificationLoadException(string.Format("Unable to parse value of 'trafficload' field. Value was: {0}", trafficLoadField));
                }
            }
        }

        /// <summary>
        /// Fills the spec from columns 7 to 18, with column 13 not read here. Only one of the value
        /// columns 8, 9, 10, 11, 12 and 14 may be filled; the first non-blank one in that order
        /// sets Value and PolicyType.
        /// </summary>
        private void loadPolicy(CachedCsvReader reader, EFuelPolicySpecification spec)
        {
            var GainLossField = reader[7];
            var FuelValueField = reader[8];
            var FuelTimeValueField = reader[17];
            var PerNmField = reader[9];
            var PerMinuteField = reader[10];
            var PerHourField = reader[11];
            var PerHourPlusField = reader[12];
            var PerHourPlusMinField = reader[14];
            var CompanyFuelField = reader[15];
            var CommentField = reader[16];
            var NextLegFuelPolicyField = reader[18];

            spec.Comment = CommentField;

            // For example, 500 in column 8 and 3 in column 9 gives a count of 2, so the row is
            // logged and left with only its comment set.
            if (numberOfNotEmptyStrings(FuelValueField, PerNmField, PerMinuteField, PerHourField, PerHourPlusField, PerHourPlusMinField) > 1)
            {
                s_log.Warning("Ignoring invalid fuel policy due to multiple policies defined in single row");
                return;
            }

            try
            {
                NextLegFuelPolicySettings nextLegFuelpolicy;

                // A non-integer gain/loss value is skipped without error, leaving MinimumGainloss
                // at its default.
                if (!string.IsNullOrEmpty(GainLossField))
                {
                    int gainLossFuel = 0;
                    if (int.TryParse(GainLossField, out gainLossFuel))
                    {
                        spec.MinimumGainloss = gainLossFuel;
                    }
                }

                if (extraFuelTimeOn && !string.IsNullOrEmpty(FuelTimeValueField))
                {
                    spec.ValueTime = FuelTimeValueField;
                    spec.PolicyType = FuelLoadPolicyType.Fixed_Type_useExtraFuel;
                }
                else if (!string.IsNullOrWhiteSpace(FuelValueField))
                {
                    // double.Parse uses the current culture, so the decimal separator in the file
                    // has to match the running culture; a FormatException here is wrapped by the
                    // catch below.
                    var fuelValue = double.Parse(FuelValueField);
                    spec.Value = fuelValue;
                    spec.PolicyType = FuelLoadPolicyType.Fixed_Type_useExtraFuel;
                }
                else if (!string.IsNullOrWhiteSpace(PerNmField))
                {
                    var perNMfuel = double.Parse(PerNmField);
                    spec.Value = perNMfuel;
                    spec.PolicyType = FuelLoadPolicyType.PerNM;
                }
                else if (!string.IsNullOrWhiteSpace(PerMinuteField))
                {
                    var perMinute = double.Parse(PerMinuteField);
                    spec.Value = perMinute;
                    spec.PolicyType = FuelLoadPolicyType.PerMin;
                }
                else if (!string.IsNullOrWhiteSpace(PerHourField))
                {
                    var perhour = double.Parse(PerHourField);
                    spec.Value = perhour;
                    spec.PolicyType = FuelLoadPolicyType.PerHour;
                }
                else if (!string.IsNullOrWhiteSpace(PerHourPlusField))
                {
                    var perHourPlus = double.Parse(PerHourPlusField);
                    spec.Value = perHourPlus;
                    spec.PolicyType = FuelLoadPolicyType.PerHourPlus;
                }
                else if (!string.IsNullOrWhiteSpace(PerHourPlusMinField))
                {
                    var perHourPlusMin = double.Parse(PerHourPlusMinField);
                    spec.Value = perHourPlusMin;
                    spec.PolicyType = FuelLoadPolicyType.PerHourPlusMin;
                }

                nextLegFuelpolicy = NextLegFuelPolicySettings.NotDefined;
                // Company fuel is read only when column 15 has text; an unparsable number is
                // skipped without error, leaving CompanyFuel at its default.
                if (!string.IsNullOrWhiteSpace(CompanyFuelField))
                {
                    spec.NextLegFuelPolicy = nextLegFuelpolicy;
                    double companyfuelValue;
                    if (double.TryParse(CompanyFuelField, out companyfuelValue))
                    {
                        spec.CompanyFuel = companyfuelValue;
                    }
                }

                // Parsing ignores case, and a blank column 18 fails to parse, leaving both
                // PolicyType and NextLegFuelPolicy as set above. A recognised setting such as
                // "perhour" overrides PolicyType with PerHourPlusMin, whichever value column chose
                // the type earlier.
                if (Enum.TryParse<NextLegFuelPolicySettings>(NextLegFuelPolicyField, true, out nextLegFuelpolicy))
                {
                    spec.PolicyType = FuelLoadPolicyType.PerHourPlusMin;
                    spec.NextLegFuelPolicy = nextLegFuelpolicy;
                }
            }
            catch (FormatException fe)
            {
                throw new ASFlightFuelSpecificationLoadException("Unable to parse fuel policy values", fe);
            }
        }

        /// <summary>
        /// Each character of column 5 is one day digit from 1 (Monday) to 7 (Sunday). For example,
        /// "135" gives Monday, Wednesday and Friday; "8", "1a" or an eight-character string throws.
        /// Repeated digits are kept as repeated days.
        /// </summary>
        private void loadWeekdayField(CachedCsvReader reader, EFuelPolicySpecification policySpec)
        {
            var weekdayField = reader[5];

            if (!string.IsNullOrWhiteSpace(weekdayField))
            {
                if (weekdayField.Length > 7)
                {
                    throw new ASFlightFuelSpecificationLoadException("Weekday field contains a string longer than 7 characters");
                }
                else
                {
                    char[] weekdayChars = weekdayField.ToCharArray();

                    List<DayOfWeek> daysOfWeek = new List<DayOfWeek>();

                    foreach (var weekday in weekdayChars)
                    {
                        int dayNumber;
                        if (int.TryParse(weekday.ToString(), out dayNumber))
                        {
                            if (dayNumber < 1 || dayNumber > 7)
                            {
                                throw new ASFlightFuelSpecificationLoadException(string.Format("Weekday field contains integer smaller than 1 or bigger than 7. Found integer was: {0}", dayNumber));
                            }
                            else
                            {
                                DayOfWeek day = charToDayOfWeek(dayNumber);
                                daysOfWeek.Add(day);
                            }
                        }
                        else
                        {
                            throw new ASFlightFuelSpecificationLoadException(string.Format("Unable to parse character value in weekday field to a numeric value. Character was '{0}'", weekday));
                        }
                    }

                    if (daysOfWeek.Count > 0)
                    {
                        policySpec.WeekDays = daysOfWeek;
                    }
                }
            }
        }

        /// <summary>
        /// Column 1 is copied as written; a blank field leaves FlightNumber unset.
        /// </summary>
        private void loadFlightNumberField(CachedCsvReader reader, EFuelPolicySpecification policySpec)
        {
            var flightNumberField = reader[1];

            if (!string.IsNullOrWhiteSpace(flightNumberField))
            {
                policySpec.FlightNumber = flightNumberField;
            }
        }


        /// <summary>
        /// ICAO codes from columns 3 and 4 are upper-cased before lookup, so "eddf" and "EDDF"
        /// resolve the same way; blank fields leave the airport unset.
        /// </summary>
        private void loadDepAndDestAirportFields(CachedCsvReader reader, EFuelPolicySpecification policySpec)
        {
            var destField = reader[4];
            if (!string.IsNullOrWhiteSpace(destField))
            {
                policySpec.DestAirport = airportManagerInstance.GetAirportByICAO(destField.ToUpperInvariant());
            }

            var depField = reader[3];
            if (!string.IsNullOrWhiteSpace(depField))
            {
                policySpec.DepAirport = airportManagerInstance.GetAirportByICAO(depField.ToUpperInvariant());
            }
        }

        /// <summary>
        /// Resolves the aircraft from column 0 (space-separated types) and column 2
        /// (space-separated tail numbers, matched against aircraft names). It returns false only
        /// when types are given and none of them match. With both columns blank, or only tail
        /// numbers that match nothing, it returns true with an empty aircraft list.
        /// </summary>
        private bool loadAircraftField(CachedCsvReader reader, EFuelPolicySpecification policySpec)
        {
            var aircraftField = reader[0];
            var tailNoField = reader[2];

            List<EAircraft> acFields = new List<EAircraft>();

            if (!string.IsNullOrWhiteSpace(aircraftField))
            {
                // For example, "a320 b738" becomes "A320" and "B738", and each type is matched
                // against ATCInfo.TypeOfAircraft ignoring case.
                var aircraftTypes = aircraftField.ToUpperInvariant().Split(' ');
                for (int i = 0; i < aircraftTypes.Length; i++)
                {
                    string aircraftType = aircraftTypes[i];
                    IEnumerable<IEAircraft> filteredAircrafts = aircraftRepo.GetAllAircrafts().Where<IEAircraft>(a => { return a.ATCInfo.TypeOfAircraft.Equals(aircraftType, StringComparison.InvariantCultureIgnoreCase); });
                    foreach (IEAircraft ac in filteredAircrafts)
                    {
                        // When tail numbers are also given, they narrow the type matches. For
                        // example, types "A320" plus tails "D-ABC D-XYZ" keep only A320s named
                        // D-ABC or D-XYZ; the Contains check prevents duplicates when a type is
                        // listed twice.
                        if (!string.IsNullOrEmpty(tailNoField))
                        {
                            if (tailNoField.Split(' ').Any(s => s.Equals(ac.Name, StringComparison.InvariantCultureIgnoreCase)) && !acFields.Contains<IEAircraft>(ac))
                            {
                                acFields.Add(ac as EAircraft);
                            }
                        }
                        else
                        {
                            if (!acFields.Contains<IEAircraft>(ac))
                            {
                                acFields.Add(ac as EAircraft);
                            }
                        }
                    }
                }
                if (acFields.Count == 0)
                {
                    return false;
                }
            }
            else if (!string.IsNullOrEmpty(tailNoField))
            {
                var aircraftTailnumbers = tailNoField.Split(' ');
                for (int i = 0; i < aircraftTailnumbers.Length; i++)
                {
                    string aircraftTailnumber = aircraftTailnumbers[i];
                    // SingleOrDefault throws if two aircraft share the name, and that exception is
                    // then wrapped by the caller's catch. A repository entry that is not an
                    // EAircraft becomes null here and is skipped.
                    EAircraft ac = aircraftRepo.SingleOrDefault(a => a.Name.Equals(aircraftTailnumber, StringComparison.InvariantCultureIgnoreCase)) as EAircraft;
                    if (ac != null && !acFields.Contains(ac))
                    {
                        acFields.Add(ac);
                    }
                }
            }

            // OfType also drops any null left by the earlier as EAircraft casts, so the list holds
            // only resolved aircraft.
            policySpec.Aircrafts = acFields.OfType<IEAircraft>().ToList();

            return true;
        }

        /// <summary>
        /// The caller has already checked that the number is within 1 to 7, so the default branch
        /// is reached only if this method is called from elsewhere.
        /// </summary>
        private DayOfWeek charToDayOfWeek(int dayNumber)
        {
            switch (dayNumber)
            {
                case 1:
                    return DayOfWeek.Monday;
                case 2:
                    return DayOfWeek.Tuesday;
                case 3:
                    return DayOfWeek.Wednesday;
                case 4:
                    return DayOfWeek.Thursday;
                case 5:
                    return DayOfWeek.Friday;
                case 6:
                    return DayOfWeek.Saturday;
                case 7:
                    return DayOfWeek.Sunday;
                default:
                    throw new ASFlightFuelSpecificationLoadException("Invalid day of week definition");
            }
        }

        /// <summary>
        /// Whitespace-only strings count as empty, so a column holding a single space does not
        /// count as a second policy.
        /// </summary>
        private int numberOfNotEmptyStrings(params string[] strings)
        {
            return strings.Where(str => !string.IsNullOrWhiteSpace(str)).Count();
        }
      
        #endregion

        #region IManagerAdapter methods
        /// <summary>
        /// Re-reads and re-parses the file on every call, returning the same reverse-ordered list
        /// as GetFuelPolicySpecifications.
        /// </summary>
        public IEnumerable<IEFuelPolicySpecification> GetAllData()
        {
            return GetFuelPolicySpecifications();
        }

        public IEFuelPolicySpecification GetData(String identifier)
        {
            return null;
        }
        #endregion

        #region IObservableObject methods
        public event EventHandler DataChanged;

        protected virtual void OnDataChanged(EventArgs e)
        {
            if (DataChanged != null)
            {
                DataChanged(this, e);
            }
        }
        #endregion

        #region Private methods

        /// <summary>
        /// Re-raises the strategy's file-change notification as this adapter's own DataChanged,
        /// with new EventArgs and this adapter as the sender.
        /// </summary>
        private void ReloadStrategy_DataChanged(object sender, EventArgs e)
        {
            this.OnDataChanged(new EventArgs());
        }
        #endregion

        #region IManagerAdapter Members (Interface)
        public void Clean()
        {
        }
        #endregion


        public IMDataReloadStrategy ReloadStrategy { get; set; }


        /// <summary>
        /// Locates the default fuel policy directory for the account and builds two paths: the
        /// template path in templateDir with the same file name, and the configuration path in
        /// configurationDir with the extension changed to "csc". These are passed to ASCSVHelper
        /// together with the column mapping.
        /// </summary>
        public static void IntegrityCheck(string templateDir, string configurationDir, IAccount account)
        {
            ASFileName m_templateFilename = new ASFileName(Path.Combine((new MFuelPolicySpecificationLocator().ResolveLocation(SelnoTix.Domain.ASLocation.Location.Derived_Location_types.MFuelPolicySpecificationDefaultLocation.Create(account)) as SelnoTix.Domain.ASLocation.MDirectoryAddress).Path, StdfuelCsvFilename));
            var templateFilename = Path.Combine(templateDir, m_templateFilename.FileName);
            var configurationFilename = Path.Combine(configurationDir, Path.ChangeExtension(m_templateFilename.FileName, "csc"));

            CsvMapper<EFuelPolicySpecification> mapping = CreateCsvMapping();

            ASCSVHelper.IntegrityCheck<EFuelPolicySpecification>(m_templateFilename.Name, configurationFilename, templateFilename, mapping);
        }

        /// <summary>
        /// Maps CSV columns 0 to 17 to properties, with aircraft and airport converters built from
        /// the static fields, so a constructor must have run first for these converters to get
        /// non-null sources. Columns 8 to 14 all map to Value, matching the single-value-column
        /// rule in loadPolicy.
        /// </summary>
        private static CsvMapper<EFuelPolicySpecification> CreateCsvMapping()
        {
            CsvMapper<EFuelPolicySpecification> mapper = new CsvMapper<EFuelPolicySpecification>();

            mapper.SetMapping(0, x => x.Aircrafts);
            mapper.setConverter(0, GenericCSVConverters.GetTypeofAircraftConverter(aircraftRepo));

            mapper.SetMapping(1, x => x.FlightNumber);

            mapper.SetMapping(2, x => x.TailNumber);

            mapper.SetMapping(3, x => x.DepAirport);
            mapper.setConverter(3, GenericCSVConverters.GetAirportConverter(airportManagerInstance));

            mapper.SetMapping(4, x => x.DestAirport);
            mapper.setConverter(4, GenericCSVConverters.GetAirportConverter(airportManagerInstance));

            mapper.SetMapping(5, x => x.WeekDays);
            mapper.setConverter(5, ASCSVHelper.WeekDaysConverter);

            mapper.SetMapping(6, x => x.TrafficLoad);

            mapper.SetMapping(7, x => x.MinimumGainloss);

            mapper.SetMapping(8, x => x.Value);

            mapper.SetMapping(9, x => x.Value);

            mapper.SetMapping(10, x => x.Value);

            mapper.SetMapping(11, x => x.Value);

            mapper.SetMapping(12, x => x.Value);

            mapper.SetMapping(13, x => x.Value);

            mapper.SetMapping(14, x => x.Value);

            mapper.SetMapping(15, x => x.CompanyFuel);

            mapper.SetMapping(16, x => x.Comment);

            mapper.SetMapping(17, x => x.ValueTime);

            return mapper;
        }
    }
}
