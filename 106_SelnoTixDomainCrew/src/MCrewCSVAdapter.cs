/*
 * Reads and appends crew members in a semicolon-separated CSV file, with a fixed mapping of five
 * columns to ECrewMember properties. The constructor checks the path and hooks a file-change
 * reload strategy whose DataChanged event is re-raised as this adapter's own until Clean detaches
 * it. Reads go through GetAllData, which GetData filters by ID; writes use the same mapper, so
 * written and read columns line up. IntegrityCheck is static and works on the default crew file
 * location for an account.
 */
using SelnoTix.Domain.Crew.Entity;
using SelnoTix.Domain.Crew.Exceptions;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.DataReload;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Domain.ASLocation;
using SelnoTix.Domain.ASLocation.Locator;
using SelnoTix.Domain.DataReloadStrategies;
using SelnoTix.Foundation.PelroVo;
using SelnoTix.Foundation.PelroVo.Exceptions;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASIoUtility;
using ASInterfaces.UserInterfaces;
using System;
using System.Collections.Generic;
using System.Linq;

namespace SelnoTix.Domain.Crew
{
    public class MCrewCSVAdapter : IMCrewAdapter
    {
        #region CSV ATTRIBUTE MAPPING
        /// <summary>
        /// Zero-based column positions in each row: ID, full name, ID number, GSM number, role.
        /// </summary>
        private static int CREW_ID_COLUMN = 0;
        private static int CREW_NAME_COLUMN = 1;
        private static int CREW_IDNUMBER_COLUMN = 2;
        private static int CREW_GSMNUMBER_COLUMN = 3;
        private static int CREW_ROLE_COLUMN = 4;
        #endregion
        /// <summary>
        /// Name of the CSV file containing the required data.
        /// </summary>
        private string csvFilePath;
        private bool ignoreErrors;
        
        /// <summary>
        /// Initializes the class with a CSV file path containing the required
        /// data.
        /// </summary>
        /// <param name="csvPath">Path of the CSV file.</param>
        public MCrewCSVAdapter( string csvPath, bool ignoreErrors = false)
        {
            ASFileName inPath = new ASFileName(csvPath);
            // Checks run in order: a malformed path raises ASCrewCSVAdapterException, then a
            // well-formed path to a missing file raises ASCrewDataNotFoundException, both at
            // MEDIUM severity.
            if (inPath.IsWellFormed == false)
            {
                string msg = Strings.ERR_CREW_CSV_PATH_NULL_OR_EMPTY;
                throw new ASCrewCSVAdapterException(
                    SeverityLevel.MEDIUM, 
                    msg, 
                    new ArgumentNullException(nameof(csvFilePath)),
                    this);
            }

            if (inPath.Exists == false)
            {
                throw new ASCrewDataNotFoundException(
                    String.Format(Strings.ERR_CREW_CSV_PATH_INVALID, csvPath),
                    new System.IO.FileNotFoundException(),
                    SeverityLevel.MEDIUM);
            }

            // The reload strategy watches the same file; the handler stays subscribed until Clean
            // removes it.
            ReloadStrategy = new MFileChangedDataReloadStrategy(inPath);
            ReloadStrategy.DataChanged += whenDataChanges;

            this.ignoreErrors = ignoreErrors;
            csvFilePath = csvPath;
        }


        #region ICrewAdapter Implementation
        public void SaveCrewMember(ECrewMember member)
        {
            CsvMapper<ECrewMember> mapper = createMapper();
            // Appends through the shared mapper with ';' as separator, the same format GetAllData
            // reads.
            ASCSVHelper.appendToCsvFile(csvFilePath, mapper, member, ';');
        }

        public void SaveCrewMembers(List<ECrewMember> members)
        {
            CsvMapper<ECrewMember> mapper = createMapper();
            ASCSVHelper.appendToCsvFile(csvFilePath, mapper, members, ';');
        }
        #endregion

        public IEnumerable<ICrewMember> GetAllData()
        {
            try
            {
                CsvMapper<ECrewMember> mapper = createMapper();
                //Check number of mapped columns vs actual number of columns
                int mappedCols = mapper.GetHeaders().Length;
                // Guards that the mapper defines five columns before reading; the generic
                // Exception thrown here is not the type caught below, so it leaves the method
                // unwrapped.
                if (mappedCols != 5)
                {
                    throw new Exception(
                        String.Format(
                            "'{0}' -  Missing columns - Mapped " +
                            "'{1}' - Expected '{2}'",
                            "crew.csv",
                            mappedCols,
                            5));
                }
                // The ignoreErrors flag from the constructor is handed to the CSV helper together
                // with the ';' separator.
                return ASCSVHelper.readCsvFile(this.csvFilePath, mapper, ';', this.ignoreErrors);
            }
            catch (ASCSVMalformedFileException ex)
            {
                // Only ASCSVMalformedFileException is turned into ASCrewInvalidCrewFileException,
                // keeping the original as inner exception; other failures propagate unchanged.
                throw new ASCrewInvalidCrewFileException(Strings.ERR_INVALID_CREW_CSV_FILE, ex, SeverityLevel.HIGH, this);
            }
        }

        /// <summary>
        /// Static so the static IntegrityCheck shares the column mapping used for reads and writes;
        /// each entry ties a column index to a property getter and a header text.
        /// </summary>
        private static CsvMapper<ECrewMember> createMapper()
        {
            CsvMapper<ECrewMember> mapper = new CsvMapper<ECrewMember>();
            mapper.SetMapping(CREW_ID_COLUMN, member => member.CrewMemberID, "Crew ID");
            mapper.SetMapping(CREW_IDNUMBER_COLUMN, member => member.IDNumber, "Crew Name");
            mapper.SetMapping(CREW_GSMNUMBER_COLUMN, member => member.GSMNumber, "ID Number");
            mapper.SetMapping(CREW_NAME_COLUMN, member => member.FullName, "GSM Number");
            mapper.SetMapping(CREW_ROLE_COLUMN, member => member.Role, "Role");
            return mapper;
        }

        public ICrewMember GetData(string identifier)
        {
            // Matches IDs ignoring case under the current culture, so "ab1" finds "AB1"; returns
            // the first match in file order, or null when none matches, and every call reads the
            // file again through GetAllData.
            return this.GetAllData().Where(member =>
                member.CrewMemberID.Equals(identifier,
                    StringComparison.CurrentCultureIgnoreCase))
                .FirstOrDefault();
        }

        public static void IntegrityCheck(string templateDir,
            string configurationDir, IAccount account)
        {
            // Resolves the account's default crew location through the locator, casts it to a
            // directory address and appends the factory's file name.
            ASFileName sourceCsvFile = 
                new ASFileName(System.IO.Path.Combine(
                    ((MDirectoryAddress)MCrewLocator.Instance.ResolveLocation(
                        MDefaultCrewLocation.CreateDefaultCrewLocation(account))).Path,
                    MCrewAdapterFactory.FileName));

            // The template sits under templateDir in a folder named after the CREW enum member,
            // under the crew file's name.
            string templateFile = System.IO.Path.Combine(
                templateDir,
                PPSDataType.CREW.ToString(), sourceCsvFile.FileName);
            
            // The configuration file sits in configurationDir under the crew file's name with its
            // extension changed to "csc" by Path.ChangeExtension.
            string configFile = System.IO.Path.Combine(
                configurationDir,
                System.IO.Path.ChangeExtension(sourceCsvFile.FileName, 
                "csc"));

            CsvMapper<ECrewMember> mapper = createMapper();
            ASCSVHelper.IntegrityCheck(
                sourceCsvFile.Name,
                configFile, 
                templateFile, 
                mapper);
        }
        
        #region Change Support
        public IMDataReloadStrategy ReloadStrategy {get;set;}
        public event EventHandler DataChanged;

        protected virtual void OnDataChanged(EventArgs e)
        {
            if (this.DataChanged != null)
            {
                this.DataChanged(this, e);
            }
        }

        private void whenDataChanges(object sender, EventArgs e)
        {
            // Re-raises the strategy's notification with this adapter as sender, so subscribers
            // see the adapter rather than the strategy.
            this.OnDataChanged(new EventArgs());
        }

        public void Clean()
        {
            // ReloadStrategy has a public setter and may be null; only the strategy currently
            // assigned is detached and then cleaned.
            if (this.ReloadStrategy != null)
            {
                this.ReloadStrategy.DataChanged -= whenDataChanges;
                this.ReloadStrategy.Clean();
            }
        }
        #endregion
    }
}
