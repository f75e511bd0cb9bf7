/*
 * Exposes settings for one user and that user's current account. Directory locations come from
 * EDomainSettings, and a long list of flags and values comes from the account's PPS8Configuration.
 * Most configuration properties call GetConfiguration again on every read, and this class keeps no
 * copy of the result. Corporate settings are built by an MCorporateSettingsAdapter created in the
 * constructor, and they are rebuilt whenever that adapter raises DataChanged. Clean detaches that
 * handler and cleans the adapter.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASIoUtility;
using System;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.Configurations.Exceptions;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using System.Collections.Generic;
using SelnoTix.Business.Configuration.Model;
using System.Linq;
using SelnoTix.Business.Configuration;
using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.Utility.ASUnits.Currency;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.ManagerRepository;
using System.IO;
using SelnoTix.Domain.Configurations.Adapters;
using ASInterfaces.UserInterfaces;
using System.Diagnostics;
using SelnoTix.Domain.ASInterfaces;
using SelnoTix.Utility.ASErrorHandling;
using System.Threading;

namespace SelnoTix.Domain.Configurations.Entity
{
    /// <summary>
    /// This class is for storing user specific settings. 
    /// </summary>
    public class EUserSettings : IUserSettings
    {
        #region Private Members

        /// <summary>
        /// Holds the user whose CurrentAccount, name and password drive every directory and
        /// configuration lookup. CurrentAccount is read at each call rather than captured, so
        /// results follow whatever account the user has at that moment.
        /// </summary>
        private IUser m_User;
        private EDomainSettings m_DomainSettings;
        /// <summary>
        /// This reference is replaced, not mutated, each time the adapter raises DataChanged.
        /// </summary>
        private ECorporateSettings m_corporateSettings;
        private MCorporateSettingsAdapter m_corporateSettingsAdapter;

        /// <summary>
        /// This is the only setting held locally. It starts false and is not persisted by this
        /// class.
        /// </summary>
        private bool m_ShouldInformRWANotAvailForAircraft = false;

        /// <summary>
        /// Per-type logger, used for the retry warnings in backupExistingDir.
        /// </summary>
        private ASLog m_logger = ASLogManager.Instance.GetLogger(typeof(EUserSettings));

        #endregion

        /// <summary>
        /// The parameter named userId is the full IUser object. The adapter must be created and
        /// subscribed before initializeCorporateSettings runs, because createCorporateSettings
        /// reads m_corporateSettingsAdapter and would hit null otherwise.
        /// </summary>
        public EUserSettings(EDomainSettings domainSettings, IUser userId)
        {
            m_User = userId;
            m_DomainSettings = domainSettings;

            // make sure adapters are initialized once
            if (m_corporateSettingsAdapter == null)
            {
                m_corporateSettingsAdapter = new MCorporateSettingsAdapter(domainSettings, m_User);
                m_corporateSettingsAdapter.DataChanged += CorporateSettingsAdapter_DataChanged;
            }

            initializeCorporateSettings();
        }


        /// <summary>
        /// Builds a new business Account from the current account's ICAO ID and a business User
        /// from the user name string and password, then asks Config for that user's configuration.
        /// Each settings property below pays for this whole call on every read.
        /// </summary>
        private Business.Configuration.Model.PPS8Configuration GetConfiguration()
        {
            var account = new SelnoTix.Business.Configuration.Account(m_User.CurrentAccount.ICAO_ID);
            return Config.GetConfiguration(new Business.Configuration.User(m_User.UserNameString, m_User.Password, account));
        }

        private void initializeCorporateSettings()
        {
            m_corporateSettings = createCorporateSettings(m_DomainSettings, m_User);
        }

        /// <summary>
        /// Both parameters are ignored; the result comes from the adapter alone.
        /// </summary>
        protected ECorporateSettings createCorporateSettings(EDomainSettings domainSettings, IUser user)
        {
            return m_corporateSettingsAdapter.CreateCorporateSettings();
        }

        /// <summary>
        /// Rebuilds the corporate settings so that CorporateSettings returns an object reflecting
        /// the adapter's new data.
        /// </summary>
        private void CorporateSettingsAdapter_DataChanged(object sender, System.EventArgs e)
        {
            initializeCorporateSettings();
        }

        #region IUserSettings members

        /// <summary>
        /// Combines the domain's user temp directory with a per-user folder named '&lt;user
        /// name&gt;@&lt;account name&gt;' from getCurrentUserPPSName. As a result, users and
        /// accounts sharing one temp root get separate folders.
        /// </summary>
        public ASDirectory GetTempDataDir()
        {
            string currentUserPPSName = getCurrentUserPPSName();
            return new ASDirectory(m_DomainSettings.GetUserTempDir(), currentUserPPSName, true);
        }

        /// <summary>
        /// The PDF folder sits inside the per-user temp folder, so it inherits the same per-user
        /// and per-account separation.
        /// </summary>
        public ASDirectory GetPDFFilesDir()
        {
            return new ASDirectory(GetTempDataDir(), "PDF documents", true);
        }

        /// <summary>
        /// Shared data is resolved per account, not per user, so every user of the same account
        /// gets the same directory.
        /// </summary>
        public ASDirectory GetCompanyDataDir()
        {
            return m_DomainSettings.GetSharedDataDir(m_User.CurrentAccount);
        }


        public ASDirectory GetLocalDataDir()
        {
            return m_DomainSettings.GetLocalProfileDataDir(m_User.CurrentAccount);
        }

        /// <summary>
        /// This overload narrows the local profile directory by data type, for the current account.
        /// </summary>
        public SelnoTix.Utility.ASIoUtility.ASDirectory GetUserDataDir(PPSDataType dataType)
        {
            return m_DomainSettings.GetLocalProfileDataDir(dataType, m_User.CurrentAccount);
        }

        /// <summary>
        /// Joins the Personal folder, AppVersionPath, the ICAO ID and "\OUTPUT" by plain string
        /// concatenation, so any separators between the first three parts come only from
        /// AppVersionPath. For example, an AppVersionPath of "\PPS\" and ICAO ID "ABC" give
        /// "&lt;Personal&gt;\PPS\ABC\OUTPUT".
        /// </summary>
        public ASDirectory GetUserFriendlyOutputDir()
        {
            string currentUserPPSName = getCurrentUserPPSName();

            return new ASDirectory(System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal) + m_DomainSettings.AppVersionPath + m_User.CurrentAccount.ICAO_ID + "\\OUTPUT");
        }

        /// <summary>
        /// Moves an existing directory to a new name and returns that name. If the directory does
        /// not exist, nothing is moved and its own full path is returned.
        /// </summary>
        protected virtual string backupExistingDir(DirectoryInfo existingDir)
        {
            string backupDirPath = existingDir.FullName;

            if (existingDir.Exists)
            {
                bool bUniqueNameExist = false;
                // Tries the names '<path>_<i>_<ticks>' for i from 1 to 9 and keeps the first one
                // that does not exist. For example, C:\Data with i = 1 gives C:\Data_1_<current
                // ticks>.
                for (int i = 1; i < 10 && !bUniqueNameExist; i++)
                {
                    backupDirPath = string.Format("{0}_{1}_{2}", existingDir.FullName, i, DateTime.Now.Ticks.ToString());
                    if (!new DirectoryInfo(backupDirPath).Exists)
                    {
                        bUniqueNameExist = true;
                        break;
                    }
                }
                // When all nine candidates exist, one more name with 11 in the index slot is
                // tried. If that also exists, an exception is thrown instead of attempting the
                // move.
                if (!bUniqueNameExist)
                {
                    backupDirPath = string.Format("{0}_{1}_{2}_{3}", existingDir.FullName, 11, DateTime.Now.Ticks.ToString(), new Guid());
                    var dir = new DirectoryInfo(backupDirPath);
                    if (dir.Exists)
                    {
                        throw new Exception("Unable to create unique directory name");     // that would be weird, but let's be prepared to cover all the options
                    }
                }
                ASLogManager.Instance.GetLogger(GetType()).Debug("EUserSettings.backupExistingDir - Renaming old directory to '" + backupDirPath + "'");

                // The move is tried up to five times, with a 500 ms sleep after each IOException,
                // so a briefly locked directory gets about 2.5 seconds. Exception types other than
                // IOException are not caught and propagate at once.
                int j = 0, max = 5;
                for (; j < max; j++)
                {
                    try
                    {
                        existingDir.MoveTo(backupDirPath);
                    }
                    catch (IOException ioex)
                    {
                        m_logger.Warning(string.Format("Failed to rename some random PPS directory. Retry count: {0}", j), ioex);
                        Thread.Sleep(500);
                        continue;
                    }
                    break;
                }
                // j only reaches max when all five attempts failed, because a successful move
                // breaks out of the loop while j is still below max.
                if (j == max)
                {
                    throw new Exception("Failed to rename some random PPS dir");
                }
            }
            return backupDirPath;
        }

        public IUserLicense UserLicense
        {
            // Fetches the current account's license collection again on each read and indexes it
            // by this user object.
            get { return m_DomainSettings.GetUserLicenses(m_User.CurrentAccount)[m_User]; }
        }

        public bool ShouldInformRWANotAvailForAircraft
        {
            get { return m_ShouldInformRWANotAvailForAircraft; }
            set { m_ShouldInformRWANotAvailForAircraft = value; }
        }

        public bool ShouldCheckIfFlightsWereDownloadedBeforeUpload
        {
            // Comes from the domain settings rather than from the account configuration.
            get { return m_DomainSettings.ShouldCheckIfFlightsWereDownloadedBeforeUpload; }
        }

        public String AvoidFIR
        {
            get { return GetConfiguration().StamData.AvoidFIR; }
        }

        public bool AllowCargoOffload
        {
            get { return GetConfiguration().StamData.AllowCargoOffload; }
        }

        public bool IsOPTFL
        {
            get { return GetConfiguration().StamData.IsOptimumFlightlevel; }
        }

        public bool IsCALVELIA
        {
            get { return GetConfiguration().StamData.IsCALVELIA; }
        }

        public bool IncludeEETInRemarks
        {
            get { return GetConfiguration().StamData.IncludeEETInRemarks; }
        }

        public bool IsERA
        {
            // Reads the same configuration field as UseEnRouteAlternate, so the two properties
            // always agree.
            get { return GetConfiguration().StamData.UseEnRouteAlternate; }
        }

        public bool IsITX
        {
            get { return GetConfiguration().StamData.IsITX; }
        }

        public bool UseFILEAS
        {
            get { return GetConfiguration().StamData.UseFileAs; }
        }

        public bool UseTESTCFMU
        {
            get { return GetConfiguration().StamData.UseTestCFMU; }
        }

        public bool UseLIVECFMU
        {
            get { return GetConfiguration().StamData.UseLiveCFMU; }
        }

        public bool UseDYNA
        {
            get { return GetConfiguration().StamData.UseDYNA; }
        }

        public bool UseDYNB
        {
            get { return GetConfiguration().StamData.UseDYNB; }
        }

        public bool UseDYNC
        {
            get { return GetConfiguration().StamData.UseDYNC; }
        }

        public ASMoney JetFuelPrice
        {
            // The stored per-liter price has no currency of its own. It is tagged Euro or Dollar
            // according to UseEuroAsDefaultCurrency, which fetches the configuration again, so one
            // read makes two GetConfiguration calls. For example, a stored 1.2 with the flag set
            // yields 1.2 Euro; with it cleared, 1.2 Dollar.
            get
            {
                if (UseEuroAsDefaultCurrency)
                    return ASMoney.Create<Euro>(GetConfiguration().StamData.PriceJetFuelLiterDouble);
                return ASMoney.Create<Dollar>(GetConfiguration().StamData.PriceJetFuelLiterDouble);
            }
        }

        public ASMoney AvGasPrice
        {
            // Uses the same currency rule and the same double configuration fetch as JetFuelPrice.
            get
            {
                if (UseEuroAsDefaultCurrency)
                    return ASMoney.Create<Euro>(GetConfiguration().StamData.PriceAvGasLiterDouble);
                return ASMoney.Create<Dollar>(GetConfiguration().StamData.PriceAvGasLiterDouble);
            }
        }

        public bool UseEuroAsDefaultCurrency
        {
            get { return GetConfiguration().StamData.UseEuroAsDefaultCurrency; }
        }

        public bool UseLongestSIDSTAR
        {
            get { return GetConfiguration().StamData.UseLongestSIDSTAR; }
        }

        public bool UseFullSIDSTAR
        {
            get { return GetConfiguration().StamData.UseFullSIDSTAR; }
        }

        public ASLength DefaultSIDDistance
        {
            // SIDDist is taken as a number of nautical miles; STARDist below is treated the same
            // way.
            get { return ASLength.Create(new NauticalMile(), GetConfiguration().StamData.SIDDist); }
        }

        public ASLength DefaultSTARDistance
        {
            get { return ASLength.Create(new NauticalMile(), GetConfiguration().StamData.STARDist); }
        }

        public bool UseIATAAirportIdentifiers
        {
            get { return GetConfiguration().StamData.UseIATAAirportIdentifiers; }
        }

        public bool ShouldAlternate2BeUsedAsInfoOnly
        {
            // Maps to the configuration field ALT2InfoAsStandardBool, whose name differs from this
            // property's.
            get { return GetConfiguration().StamData.ALT2InfoAsStandardBool; }
        }

        public int GroundTimeMinutes
        {
            // Returns PriceCalcGroundTimePerLeg without conversion.
            get { return GetConfiguration().StamData.PriceCalcGroundTimePerLeg; }
        }

        public bool UseOPTRT
        {
            get { return GetConfiguration().StamData.UseOPTRT; }
        }

        public bool IncludeSIDSTARInATC
        {
            get { return GetConfiguration().StamData.IncludeSIDSTARInATC; }
        }

        public bool RouteToAlternate
        {
            get { return GetConfiguration().StamData.RouteToAlternate; }
        }

        public bool ShouldPrintAdequatesOnCharts
        {
            get { return GetConfiguration().StamData.ShouldPrintAdequatesOnCharts; }
        }

        public bool CompulsaryAlternate
        {
            get { return GetConfiguration().StamData.CompulsaryAlternate; }
        }

        public bool JAROps
        {
            get { return GetConfiguration().StamData.JAROps; }
        }

        public bool UseEnRouteAlternate
        {
            get { return GetConfiguration().StamData.UseEnRouteAlternate; }
        }

        public bool DisableAdditionalFuel
        {
            get { return GetConfiguration().StamData.DisableAdditionalFuel; }
        }

        public bool UseFixedFlightlevel
        {
            get { return GetConfiguration().StamData.UseFixedFlightlevel; }
        }

        public bool ShowFuelValuesInThousandsOfPounds
        {
            get { return GetConfiguration().StamData.ShowFuelValuesInThousandsOfPounds; }
        }

        public bool ShowFuelLegInTonnes
        {
            get { return GetConfiguration().StamData.ShowFuelLegInTonnes; }
        }

        public bool DoNotPrintFirstLine
        {
            get { return GetConfiguration().StamData.DoNotPrintFirstLine; }
        }

        public bool UseThreeLinesForNavLog
        {
            get { return GetConfiguration().StamData.UseThreeLinesForNavLog; }
        }

        public bool DoNotShowAdditionalInfoOnATCFlightplan
        {
            get { return GetConfiguration().StamData.DoNotShowAdditionalInfoOnATCFlightplan; }
        }

        public bool DoNotShowFrequencyShowAirportElevation
        {
            get { return GetConfiguration().StamData.DoNotShowFrequencyShowAirportElevation; }
        }

        public bool DoNotShowHorisontalLines
        {
            get { return GetConfiguration().StamData.DoNotShowHorisontalLines; }
        }

        public bool DoNotShowTwoHorisontalLines
        {
            get { return GetConfiguration().StamData.DoNotShowTwoHorisontalLines; }
        }

        public bool DoNotShowClimbCruiseDescentOnFlightlog
        {
            get { return GetConfiguration().StamData.DoNotShowClimbCruiseDescentOnFlightlog; }
        }

        public bool DoNotPrintLinesOnFlightlog
        {
            get { return GetConfiguration().StamData.DoNotPrintLinesOnFlightlog; }
        }

        public bool DoNotPrintNavLog
        {
            get { return GetConfiguration().StamData.DoNotPrintNavLog; }
        }

        public bool PerformNewWindShearFactorCalculation
        {
            get { return GetConfiguration().StamData.PerformNewWindShearFactorCalculation; }
        }

        public bool UseOpeningHoursPlus2OnEtops
        {
            get { return GetConfiguration().StamData.UseOpeningHoursPlus2OnEtops; }
        }

        public bool PrintEmergencyAirports
        {
            get { return GetConfiguration().StamData.PrintEmergencyAirports; }
        }

        public bool PrintLatLonList
        {
            get { return GetConfiguration().StamData.PrintLatLonList; }
        }

        public bool PrintAdequateList
        {
            get { return GetConfiguration().StamData.PrintAdequateList; }
        }

        public bool PrintDiversionRoutings
        {
            get { return GetConfiguration().StamData.PrintDiversionRoutings; }
        }


        public bool ShouldRasterSecondLine
        {
            get { return GetConfiguration().StamData.ShouldRasterSecondLine; }
        }

        public bool PrintRCFNavLog
        {
            get { return GetConfiguration().StamData.PrintRCFNavLog; }
        }

        public bool PrintRVSMCheck
        {
            get { return GetConfiguration().StamData.PrintRVSMCheck; }
        }

        public bool UseAdequateAirportsFromOwnFile
        {
            get { return GetConfiguration().StamData.UseAdequateAirportsFromOwnFile; }
        }

        public bool SSLS
        {
            get { return GetConfiguration().StamData.SSLS; }
        }

        public bool UsePaxTBNOnATCFlightplan
        {
            get { return GetConfiguration().StamData.UsePaxTBNOnATCFlightplan; }
        }

        public bool PrintTOCAndTODOnFlightlog
        {
            get { return GetConfiguration().StamData.PrintTOCAndTODOnFlightlog; }
        }

        public bool ShowFuelValuesInTonnes
        {
            get { return GetConfiguration().StamData.ShowFuelValuesInTonnes; }
        }

        public bool ExtraFuelSetting
        {
            get { return GetConfiguration().StamData.ExtraFuelSetting; }
        }

        public bool Use2StandardALTs
        {
            get { return GetConfiguration().StamData.Use2StandardALTs; }
        }

        public bool GainLossValuesInEUR
        {
            get { return GetConfiguration().StamData.GainLossValuesInEUR; }
        }

        public bool MinusPrefix
        {
            get { return GetConfiguration().StamData.MinusPrefix; }
        }

        public bool SecondALT
        {
            get { return GetConfiguration().StamData.SecondALT; }
        }

        public bool ShouldPrintATCFlightplan
        {
            get { return GetConfiguration().StamData.ShouldPrintATCFlightplan; }
        }

        /// <summary>
        /// The handler is removed before the adapter is cleaned, so later DataChanged events no
        /// longer rebuild the corporate settings. m_corporateSettings keeps its last value.
        /// </summary>
        public void Clean()
        {
            if (m_corporateSettingsAdapter != null)
            {
                m_corporateSettingsAdapter.DataChanged -= CorporateSettingsAdapter_DataChanged;
                m_corporateSettingsAdapter.Clean();
            }
        }


        /// <summary>
        /// Returns an empty list, never null, for a null or empty input. Otherwise it returns one
        /// EFMSProvider per entry in the same order, copying the upload flag and mapping the type
        /// by name.
        /// </summary>
        private List<IEFMSProvider> ConvertFMSProviderList(List<FMSProvider> fmsProviders)
        {
            List<IEFMSProvider> res = new List<IEFMSProvider>();
            if (fmsProviders == null || !fmsProviders.Any())
            {
                return res;
            }
            foreach (FMSProvider fp in fmsProviders)
            {
                res.Add(new EFMSProvider() { FMSType = ConvertFMSProviderType(fp.FMSType), UploadFlightsToFMSAsDefault=fp.UploadFlightsToFMSAsDefault});
            }
            return res;
        }

        /// <summary>
        /// Maps between the two enums by member name, not by numeric value: the business value's
        /// ToString is parsed as the interface enum. A name the interface enum lacks makes
        /// Enum.Parse throw ArgumentException.
        /// </summary>
        private ASInterfaces.EntityInterfaces.FMSProviderType ConvertFMSProviderType(Business.Configuration.Model.FMSProviderType providerType)
        {
            return (ASInterfaces.EntityInterfaces.FMSProviderType)System.Enum.Parse(typeof(ASInterfaces.EntityInterfaces.FMSProviderType), providerType.ToString());
        }

        #endregion

        #region IUserSettingsPrivate members

        /// <summary>
        /// Returns the instance that is current at call time. After a DataChanged event a new
        /// object replaces it, while callers holding an earlier reference keep the old one.
        /// </summary>
        public ICorporateSettings CorporateSettings { get { return m_corporateSettings; } }

        #endregion


        #region IUserSpecificManagerFactory members

        public IUserSpecificManagersRepository ManagerRepository
        {
            get
            {
                // Delegates to the application's per-user instance for m_User; nothing is stored
                // here.
                return ASConfiguration.EApplication.UserInstance(m_User);
            }
        }

        #endregion

        #region IEUserDirectories members

        public List<IEFMSProvider> GetFMSProviders
        {
            get
            {

                // Each read fetches the configuration and builds a new list, so changes made to a
                // returned list are not kept.
                return ConvertFMSProviderList(GetConfiguration().StamData.GetFMSProviders);
            }
        }

        #endregion IEUserDirectories

        #region protected members

        /// <summary>
        /// Gives '&lt;user name&gt;@&lt;account name&gt;', which is the per-user temp folder name;
        /// an override changes that folder for every temp and PDF path.
        /// </summary>
        protected virtual string getCurrentUserPPSName()
        {
            return m_User.UserName.UserName + "@" + m_User.CurrentAccount.Name;
        }

        protected virtual string getFolderName(PPSDataType dataType)
        {
            // The folder name for a data type is the enum member's name as text.
            return dataType.ToString();
        }

        #endregion
    }
}
