using SelnoTix.Domain.Configurations.Mediator.Adapters;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.DataReload;
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Utility.ASErrorHandling;
using ASInterfaces.UserInterfaces;
using System.IO;
using SelnoTix.Domain.Configurations.Exceptions;
using System.Threading;
using SelnoTix.Foundation.ConfigurationsFoundation.Exceptions;
using System.Collections.Generic;
using SelnoTix.Domain.Configurations.Entity.Settings;
using SelnoTix.Domain.DataReloadStrategies;
using System;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;

namespace SelnoTix.Domain.Configurations.Adapters
{
    /// <summary>
    /// Reads print layout values from the shared "ppsprt.pps" file of the user's current account
    /// and raises DataChanged when that file changes.
    /// </summary>
    public class MPPSPrinterSettingsAdapter : MFileSettingsAdapter, IMUserDataAdapter, IMPPSPrinterSettingsAdapter
    {
        private IUser m_User;
        private IDomainSettings m_DomainSettings;
        /// <summary>
        /// Static so that creation is serialized across every adapter instance, not only within
        /// one.
        /// </summary>
        private static object s_SettingsCreatorMutex = new object(); // all instances must share the mutex
        const int MaxNumberOfLinesInFile = 3;

        /// <summary>
        /// Constructor - set objects and default values for the printer settings
        /// </summary>
        /// <param name="domainSettings"></param>
        /// <param name="user"></param>
        public MPPSPrinterSettingsAdapter(IDomainSettings domainSettings, IUser user)
        {
            m_User = user;
            m_DomainSettings = domainSettings;
        }

        private ASFileName m_PPSPrinterSettingsFileName = null;
        /// <summary>
        /// Null until the first load. The property getters below index into it directly, so they
        /// throw if read before CreatePPSPrinterSettings has loaded it, or if the file had fewer
        /// lines than the key needs.
        /// </summary>
        Dictionary<PPSPrinterSettingsCodes, int> m_PPSPrinterSettings = null;

        /// <summary>
        /// Occurs when the printer settings file has changed.
        /// </summary>
        public event EventHandler DataChanged;

        /// <summary>
        /// Occurs when the printer settings file stays locked.
        /// </summary>
        public event EventHandler FileLockErrorOccurred;

        /// <summary>
        /// Strategy that detects changes of the printer settings file.
        /// </summary>
        public IMDataReloadStrategy ReloadStrategy { get; set; }

        /// <summary>
        /// Returns a collection with all PPS printer settings from the local PPS printer settings file.
        /// </summary>
        /// <param name="bForceReload">reload file contents if true</param>
        /// <returns></returns>
        private Dictionary<PPSPrinterSettingsCodes, int> GetPPSPrinterSettings(IDomainSettings domainSettings, IUser user, bool bForceReload = false)
        {
            if (bForceReload || m_PPSPrinterSettings == null)
            {
                // The path and the reload strategy are set up once only. Later calls reuse the
                // first user's account even if a different user or domain settings object is
                // passed in.
                if (m_PPSPrinterSettingsFileName == null)
                {
                    var settingsFileName = new ASFileName(Path.Combine(((ASPath)domainSettings.GetSharedDataDir(PPSDataType.PPS, user.CurrentAccount)).Path, "ppsprt.pps"));
                    // A missing file throws and leaves the name unset, so the next call checks
                    // again.
                    if(!((ASPath)settingsFileName).Exists)
                    {
                        throw new ASConfigurationsException(
                            $"The file: {((ASPath)settingsFileName).Name} was not found",
                            new FileNotFoundException($"The file: {((ASPath)settingsFileName).Name} was not found", ((ASPath)settingsFileName).Name));
                    }
                    m_PPSPrinterSettingsFileName = settingsFileName;
                    ReloadStrategy = new MFileChangedDataReloadStrategy(m_PPSPrinterSettingsFileName);
                    // Subscribed once because this block runs only while the file name is null, so
                    // handlers are not attached more than once.
                    ReloadStrategy.DataChanged += ReloadStrategy_DataChanged;

                }
                // Waits up to 9 checks of 500 ms each (about 4.5 s) while the file is read-locked.
                // The loop starts at 1 and stops before 10.
                int i = 1;
                const int maxAttempts = 10;
                var FileLockErrorMessage = string.Empty;

                var pps_printer_file = new FileInfo(((ASPath)m_PPSPrinterSettingsFileName).Name);
                while (i < maxAttempts)
                {
                    try
                    {
                        if (FileExtensions.IsFileReadLocked(pps_printer_file))
                            Thread.Sleep(500);
                        else
                            break;                        
                    }
                    catch (Exception ex)
                    {
                        FileLockErrorMessage = $"Exception occurred while trying to read the file: {((ASPath)m_PPSPrinterSettingsFileName).Name} ({i}) - {ex.ToString()}";
                        ASLogManager.Instance.GetLogger(GetType()).Debug(FileLockErrorMessage);
                    }
                    i++;
                }

                // i reaches maxAttempts only when no check found the file unlocked. The event is
                // raised, but the read below still runs and may fail on the lock.
                if (i == maxAttempts)
                {
                    OnFileLockErrorOccurred(((ASPath)m_PPSPrinterSettingsFileName).Name, FileLockErrorMessage);
                }

                // Calls the overload that takes a file name, which parses the file contents.
                m_PPSPrinterSettings = GetPPSPrinterSettings(m_PPSPrinterSettingsFileName);
                
            }
            return m_PPSPrinterSettings;
        }

        /// <summary>
        /// Reads the contents of the PPS Printer Settings file.
        /// </summary>
        /// <param name="fileName">A fully qualified file name including location.</param>
        /// <returns></returns>
        private Dictionary<PPSPrinterSettingsCodes, int> GetPPSPrinterSettings(ASFileName fileName)
        {
            // Read the file contents and store the portrait and landscape settings
            string strLocalPPSPrinterSettings = File.ReadAllText(((ASPath)fileName).Name);
            var printerSettings = new Dictionary<PPSPrinterSettingsCodes, int>();

            // loop the settings (max of three lines - Portrait printer, Landscape printer, price)
            using (StringReader reader = new StringReader(strLocalPPSPrinterSettings))
            {
                // Line 1 is the portrait layout, line 2 landscape, line 3 price offer. Each line
                // holds "width,length,fontSize,leftMargin", for example "80,66,10,2".
                int lineNumber = 1;
                string sLine = reader.ReadLine();
                while (sLine != null)
                {
                    // A blank line anywhere among the first three lines makes the whole file fail,
                    // including a trailing empty line before line 3 is reached.
                    if (string.IsNullOrEmpty(sLine))
                    {                        
                        throw new ASConfigurationsException("Error reading PPS Printer settings - line is empty");
                    }

                    var items = sLine.Split(",".ToCharArray());
                    if (items.Length != 4)
                    {
                        throw new ASConfigurationsException("Error reading PPS Printer settings - line does not contain the expected number of values");
                    }

                    var iPageWidthCharacters = 0;
                    if (!int.TryParse(items[0], out iPageWidthCharacters))
                    {
                        throw new ASConfigurationsException($"Error reading PPS Printer settings - the page width value of line number {lineNumber} is not a valid number");
                    }

                    var iPageLengthLines = 0;
                    if (!int.TryParse(items[1], out iPageLengthLines))
                    {
                        throw new ASConfigurationsException($"Error reading PPS Printer settings - the page length value of line number {lineNumber} is not a valid number");
                    }

                    var iFontSize = 0;
                    if (!int.TryParse(items[2], out iFontSize))
                    {
                        throw new ASConfigurationsException($"Error reading PPS Printer settings - the font size value of line number {lineNumber} is not a valid number");
                    }

                    var iLeftMargin = 0;
                    if (!int.TryParse(items[3], out iLeftMargin))
                    {
                        throw new ASConfigurationsException($"Error reading PPS Printer settings - the left margin value of line number {lineNumber} is not a valid number");
                    }

                    if (lineNumber == 1)
                    {
                        printerSettings.Add(PPSPrinterSettingsCodes.PortraitPrinterPageWidthCharacters, iPageWidthCharacters);
                        printerSettings.Add(PPSPrinterSettingsCodes.PortraitPrinterPageLengthLines, iPageLengthLines);
                        printerSettings.Add(PPSPrinterSettingsCodes.PortraitPrinterFontSize, iFontSize);
                        printerSettings.Add(PPSPrinterSettingsCodes.PortraitPrinterLeftMargin, iLeftMargin);
                    }
                    if (lineNumber == 2)
                    {
                        printerSettings.Add(PPSPrinterSettingsCodes.LandscapePrinterPageWidthCharacters, iPageWidthCharacters);
                        printerSettings.Add(PPSPrinterSettingsCodes.LandscapePrinterPageLengthLines, iPageLengthLines);
                        printerSettings.Add(PPSPrinterSettingsCodes.LandscapePrinterFontSize, iFontSize);
                        printerSettings.Add(PPSPrinterSettingsCodes.LandscapePrinterLeftMargin, iLeftMargin);
                    }
                    if (lineNumber == 3)
                    {
                        printerSettings.Add(PPSPrinterSettingsCodes.PriceOfferPrinterPageWidthCharacters, iPageWidthCharacters);
                        printerSettings.Add(PPSPrinterSettingsCodes.PriceOfferPrinterPageLengthLines, iPageLengthLines);
                        printerSettings.Add(PPSPrinterSettingsCodes.PriceOfferPrinterFontSize, iFontSize);
                        printerSettings.Add(PPSPrinterSettingsCodes.PriceOfferPrinterLeftMargin, iLeftMargin);
                    }

                    // Lines after the third are never read.
                    if (lineNumber == MaxNumberOfLinesInFile)
                    {
                        return printerSettings;
                    }

                    sLine = reader.ReadLine();
                    lineNumber++;
                }
            }

            // Reached only when the file has fewer than three lines; the codes for the missing
            // layouts are then absent from the dictionary.
            return printerSettings;
        }

        /// <summary>
        /// Raises <see cref="DataChanged"/>.
        /// </summary>
        /// <param name="e"></param>
        protected virtual void OnDataChanged(EventArgs e)
        {
            // The handler is copied first so that an unsubscribe on another thread between the
            // check and the call cannot cause a null call.
            EventHandler handler = DataChanged;
            if (handler != null)
            {
                handler(this, e);
            }
        }

        /// <summary>
        /// Update the local data
        /// </summary>
        /// <param name="e"></param>
        void ReloadStrategy_DataChanged(object sender, EventArgs e)
        {
            OnDataChanged(new EventArgs());
        }

        /// <summary>
        /// OnFileLockErrorOccurred
        /// </summary>
        /// <param name="fileName"></param>
        /// <param name="error"></param>
        private void OnFileLockErrorOccurred(string fileName, string error)
        {
            EventHandler handler = FileLockErrorOccurred;

            if (handler != null)
            {
                // Listeners get FileLockErrorArgs and must cast EventArgs to read the file name
                // and error.
                FileLockErrorArgs args = new FileLockErrorArgs(fileName, error);

                handler(this, args);
            }
        }

        // interface implementation (IMPPSPrinterSettingsAdapter)
        /// <summary>
        /// Gets the value for page width of printing settings in number of characters (PPS Printer).
        /// </summary>
        /// <returns>value for pagev width of printing settings in number of characters (PPS Printer).</returns>
        public int FlightlogPrinterPortraitPageWidthCharacters 
        { 
            get 
            { 
                return m_PPSPrinterSettings[PPSPrinterSettingsCodes.PortraitPrinterPageWidthCharacters]; 
            } 
        }  
      
        /// <summary>
        /// Gets the value for page length of printing settings in number of lines (PPS Printer)
        /// </summary>
        /// <returns>value for page length of printing settings in number of lines (PPS Printer)</returns>
        public int FlightlogPrinterPortraitPageLengthLines 
        { 
            get 
            { 
                return m_PPSPrinterSettings[PPSPrinterSettingsCodes.PortraitPrinterPageLengthLines]; 
            } 
        }

        /// <summary>
        /// Gets the value font size of printing settings (PPS Printer)
        /// </summary>
        /// <returns>value font size of printing settings (PPS Printer)</returns>
        public int FlightlogPrinterPortraitFontSize 
        { 
            get 
            {
                return m_PPSPrinterSettings[PPSPrinterSettingsCodes.PortraitPrinterFontSize]; 
            } 
        }

        /// <summary>
        /// Gets the indicator for the left margin of printing settings (PPS Printer)
        /// </summary>
        /// <returns>left margin indicator of printing settings (PPS Printer)</returns>
        public int FlightlogPrinterPortraitLeftMargin 
        { 
            get 
            { 
                return m_PPSPrinterSettings[PPSPrinterSettingsCodes.PortraitPrinterLeftMargin]; 
            } 
        }
      
        // see comments above
        public int FlightlogPrinterLandscapePageWidthCharacters 
        { 
            get 
            { 
                return m_PPSPrinterSettings[PPSPrinterSettingsCodes.LandscapePrinterPageWidthCharacters]; 
            } 
        } 
      
        // see comments above
        public int FlightlogPrinterLandscapePageLengthLines 
        { 
            get 
            { 
                return m_PPSPrinterSettings[PPSPrinterSettingsCodes.LandscapePrinterPageLengthLines]; 
            } 
        } 

        // see comments above
        public int FlightlogPrinterLandscapeFontSize 
        { 
            get 
            { 
                return m_PPSPrinterSettings[PPSPrinterSettingsCodes.LandscapePrinterFontSize]; 
            } 
        }

        // see comments above
        public int FlightlogPrinterLandscapeLeftMargin 
        { 
            get 
            { 
                return m_PPSPrinterSettings[PPSPrinterSettingsCodes.LandscapePrinterLeftMargin]; 
            } 
        }
      
        // see comments above
        public int PriceOfferPrinterPageWidthCharacters 
        { 
            get 
            { 
                return m_PPSPrinterSettings[PPSPrinterSettingsCodes.PriceOfferPrinterPageWidthCharacters]; 
            } 
        }  
      
        // see comments above
        public int PriceOfferPrinterPageLengthLines 
        { 
            get 
            { 
                return m_PPSPrinterSettings[PPSPrinterSettingsCodes.PriceOfferPrinterPageLengthLines]; 
            } 
        } 
      
        // see comments above
        public int PriceOfferPrinterFontSize 
        { 
            get 
            { 
                return m_PPSPrinterSettings[PPSPrinterSettingsCodes.PriceOfferPrinterFontSize]; 
            } 
        }

        // see comments above
        public int PriceOfferPrinterLeftMargin 
        { 
            get 
            { 
                return m_PPSPrinterSettings[PPSPrinterSettingsCodes.PriceOfferPrinterLeftMargin]; 
            } 
        }

        /// <summary>
        /// Writes the three layouts back to ppsprt.pps, one "width,length,fontSize,leftMargin" line
        /// each (portrait, landscape, price offer), and keeps them as the current settings.
        /// </summary>
        public void UpdateSettings(Dictionary<PPSPrinterSettingsCodes, int> printerSettings)
        {
            lock (s_SettingsCreatorMutex)
            {
                GetPPSPrinterSettings(m_DomainSettings, m_User);
                var lines = new List<string>();
                for (int first = 0; first < 12; first += 4)
                {
                    var values = new List<int>();
                    for (int code = first; code < first + 4; code++)
                        values.Add(printerSettings[(PPSPrinterSettingsCodes)code]);
                    lines.Add(string.Join(",", values));
                }
                File.WriteAllText(((ASPath)m_PPSPrinterSettingsFileName).Name, string.Join(Environment.NewLine, lines));
                m_PPSPrinterSettings = new Dictionary<PPSPrinterSettingsCodes, int>(printerSettings);
            }
        }

        public void Clean()
        {
            if (ReloadStrategy != null)
            {
                ReloadStrategy.DataChanged -= ReloadStrategy_DataChanged;
                ReloadStrategy.Clean();
            }
        }

        // interface implementation
        /// <summary>
        /// Gets an instance of <see cref="EPPSPrinterSettings"/>.
        /// </summary>
        /// <returns></returns>
        public IEPPSPrinterSettings CreatePPSPrinterSettings()
        {
            // Forces a reload on every creation, and the lock stops two instances from rebuilding
            // the dictionary at the same time.
            lock (s_SettingsCreatorMutex)
            {
                // The overload with the force flag never returns null; failures come as exceptions
                // from reading or parsing.
                if (GetPPSPrinterSettings(m_DomainSettings, m_User, true) == null)
                {
                    throw new SolroTecException($"Unable to read printer settings. Please repair the application installation."); 
                }

                // The returned object reads its values through this adapter's getters.
                return new EPPSPrinterSettings(this);
            }
        }
    }
}
