/*
 * Connects the application's settings to the static Config service and translates Config's model
 * enums into the application's settings enums. ConfigInitialize builds the prerequisites from
 * three sources and passes them to Config.Initialize: the shared data folder from the application
 * settings, the WebConfigurationsEndpointAddress app setting, and a cache folder under the roaming
 * application data directory. The GetConfiguration overloads and ResetConfiguration build a Config
 * User from a user name, a password and the account's ICAO_ID, then hand it to Config. The Convert
 * methods map enum members by name and turn any unmatched value into a fallback member.
 */
using System.Configuration;
using System.IO;
using System.Linq;
using SelnoTix.Business.Configuration;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.Configurations.Map;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Utility.ASIoUtility;
using ASConfiguration;

namespace ConfigurationUtilities
{
    /// <summary>
    /// The class has no fields. Every call reads EApplication.GenericInstance or the app settings
    /// afresh, so a changed setting is seen on the next call.
    /// </summary>
    public class ConfigurationHelper
    {
        public static void ConfigInitialize()
        {
            // Building the prerequisites is where setup can fail. A missing shared folder or a
            // missing endpoint setting throws before Config.Initialize is reached, so Config is
            // never initialized with partial values.
            Config.Initialize(CreateConfigurationPrerequisites());
        }

        public static ConfigurationPrerequisites CreateConfigurationPrerequisites()
        {
            // Arguments are evaluated left to right. If both the shared folder and the endpoint
            // setting are missing, the shared folder error is the one thrown. The cache folder is
            // only described here; it is never checked or created.
            var configurationPrerequisites = new ConfigurationPrerequisites(
                GetPPSSharedFolderPath(),
                GetConfigurationApiEndPoint(),
                GetWebSettingsOfflineCacheFolderPath());
            return configurationPrerequisites;
        }

        /// <summary>
        /// Both the credentials and the account come from the given user, through CurrentAccount,
        /// with no installed-user lookup. A null user or a null current account fails with a
        /// NullReferenceException before Config is called.
        /// </summary>
        public static SelnoTix.Business.Configuration.Model.PPS8Configuration GetConfiguration(IUser iUser)
        {            
            var account = new Account(iUser.CurrentAccount.ICAO_ID);
            return Config.GetConfiguration(new SelnoTix.Business.Configuration.User(iUser.UserNameString, iUser.Password, account));
        }

        /// <summary>
        /// Serves callers that only have an account. The first user that GetInstalledUsers returns
        /// for the account supplies the credentials, so with several installed users the result
        /// depends on that method's ordering.
        /// </summary>
        public static SelnoTix.Business.Configuration.Model.PPS8Configuration GetConfiguration(IAccount iAccount)
        {
            var account = new Account(iAccount.ICAO_ID);
            IUser iUser = EApplication.GenericInstance.ApplicationSettings.GetInstalledUsers(iAccount).FirstOrDefault();
            // With no installed user there are no credentials to send, so this throws a plain
            // System.Exception naming the account instead of returning null.
            if (iUser == null)
            {
                throw new System.Exception("Error getting user from account: " + iAccount.Name);
            }
            return Config.GetConfiguration(new SelnoTix.Business.Configuration.User(iUser.UserNameString, iUser.Password, account));
        }

        /// <summary>
        /// Uses the same first-installed-user lookup and the same error as
        /// GetConfiguration(IAccount), but asks Config to reset that user's configuration. A change
        /// to one lookup belongs in the other as well.
        /// </summary>
        public static void ResetConfiguration(IAccount iAccount)
        {
            var account = new Account(iAccount.ICAO_ID);
            IUser iUser = EApplication.GenericInstance.ApplicationSettings.GetInstalledUsers(iAccount).FirstOrDefault();
            if (iUser == null)
            {
                throw new System.Exception("Error getting user from account: " + iAccount.Name);
            }
            Config.ResetUserConfiguration(new SelnoTix.Business.Configuration.User(iUser.UserNameString, iUser.Password, account));
        }

        /// <summary>
        /// Reads SharedDataPath from the application settings twice, once for the folder and once
        /// for the error message. The folder must already exist; it is not created here.
        /// </summary>
        private static DirectoryInfo GetPPSSharedFolderPath()
        {
            DirectoryInfo directoryInfo = new DirectoryInfo(((ASPath)EApplication.GenericInstance.ApplicationSettings.SharedDataPath).Path);
            if (!directoryInfo.Exists) 
                throw new System.Exception(string.Format("The PPS shared folder path {0} does not exist", ((ASPath)EApplication.GenericInstance.ApplicationSettings.SharedDataPath).Path));
            return directoryInfo;
        }

        /// <summary>
        /// Appends SelnoTix, PPS8 and SettingsCache to the roaming application data folder. For
        /// example, with that folder at C:\Data\Roaming the result is
        /// C:\Data\Roaming\SelnoTix\PPS8\SettingsCache. Unlike the shared folder, its existence is
        /// not checked.
        /// </summary>
        private static DirectoryInfo GetWebSettingsOfflineCacheFolderPath()
        {
            var selnoTixCachePath = Path.Combine(
                System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData),
                "SelnoTix",
                "PPS8",
                "SettingsCache");
            return new DirectoryInfo(selnoTixCachePath);
        }

        private static string GetConfigurationApiEndPoint()
        {
            // AppSettings gives null when the key is absent. IsNullOrEmpty therefore rejects both
            // an absent key and an empty value, while a whitespace-only value passes through as
            // the endpoint.
            string endpointAddress = ConfigurationManager.AppSettings["WebConfigurationsEndpointAddress"];
            if (string.IsNullOrEmpty(endpointAddress))
                throw new System.Exception("The URL for the Web configurations is missing");
            return endpointAddress;
        }

        /// <summary>
        /// Fetches the whole configuration through GetConfiguration(IUser) on every call, then
        /// converts only its MiniMapType_v2 feature. An unmapped map type reaches MapDataHelper as
        /// None.
        /// </summary>
        public static IMapUrlSettings GetMapUrlSettings(IUser user)
        {
            var miniMapTypeSettings = ConvertMiniMapType(GetConfiguration(user).Features.MiniMapType_v2);
            return new MapDataHelper().GetMapUrlSettings(miniMapTypeSettings);
        }

        /// <summary>
        /// Maps the model enum to the settings enum member by member, the web configuration's map
        /// types (Fir ... Streets) among them. Any value without a case, including one added to the
        /// model later, becomes None, so a new map type must get a case here.
        /// </summary>
        public static MiniMapTypeSettings ConvertMiniMapType(SelnoTix.Business.Configuration.Model.MiniMapTypeSettings miniMapType)
        {
            // Each case returns the settings member with the same name, so the mapping does not
            // depend on the two enums sharing numeric values.
            switch (miniMapType)
            {
                case SelnoTix.Business.Configuration.Model.MiniMapTypeSettings.Fir: return MiniMapTypeSettings.Fir;
                case SelnoTix.Business.Configuration.Model.MiniMapTypeSettings.DefaultFIR: return MiniMapTypeSettings.DefaultFIR;
                case SelnoTix.Business.Configuration.Model.MiniMapTypeSettings.Default: return MiniMapTypeSettings.Default;
                case SelnoTix.Business.Configuration.Model.MiniMapTypeSettings.TerritoriesFIR: return MiniMapTypeSettings.TerritoriesFIR;
                case SelnoTix.Business.Configuration.Model.MiniMapTypeSettings.Territories: return MiniMapTypeSettings.Territories;
                case SelnoTix.Business.Configuration.Model.MiniMapTypeSettings.OutdoorsFir: return MiniMapTypeSettings.OutdoorsFir;
                case SelnoTix.Business.Configuration.Model.MiniMapTypeSettings.Outdoors: return MiniMapTypeSettings.Outdoors;
                case SelnoTix.Business.Configuration.Model.MiniMapTypeSettings.SatelliteFir: return MiniMapTypeSettings.SatelliteFir;
                case SelnoTix.Business.Configuration.Model.MiniMapTypeSettings.Satellite: return MiniMapTypeSettings.Satellite;
                case SelnoTix.Business.Configuration.Model.MiniMapTypeSettings.StreetsFir: return MiniMapTypeSettings.StreetsFir;
                case SelnoTix.Business.Configuration.Model.MiniMapTypeSettings.Streets: return MiniMapTypeSettings.Streets;
                case SelnoTix.Business.Configuration.Model.MiniMapTypeSettings.SelnoTixDefaultV2_unicode:
                    return MiniMapTypeSettings.SelnoTixDefaultV2_unicode;
                case SelnoTix.Business.Configuration.Model.MiniMapTypeSettings.SelnoTixDefaultV2_ascii:
                    return MiniMapTypeSettings.SelnoTixDefaultV2_ascii;
                case SelnoTix.Business.Configuration.Model.MiniMapTypeSettings.SelnoTixSimplifiedV2_unicode:
                    return MiniMapTypeSettings.SelnoTixSimplifiedV2_unicode;
                case SelnoTix.Business.Configuration.Model.MiniMapTypeSettings.SelnoTixSimplifiedV2_ascii:
                    return MiniMapTypeSettings.SelnoTixSimplifiedV2_ascii;
                case SelnoTix.Business.Configuration.Model.MiniMapTypeSettings.SelnoTixDetailedV2_unicode:
                    return MiniMapTypeSettings.SelnoTixDetailedV2_unicode;
                case SelnoTix.Business.Configuration.Model.MiniMapTypeSettings.SelnoTixDetailedV2_ascii:
                    return MiniMapTypeSettings.SelnoTixDetailedV2_ascii;
                case SelnoTix.Business.Configuration.Model.MiniMapTypeSettings.SelnoTixOceanicV2_unicode:
                    return MiniMapTypeSettings.SelnoTixOceanicV2_unicode;
                case SelnoTix.Business.Configuration.Model.MiniMapTypeSettings.SelnoTixOceanicV2_ascii:
                    return MiniMapTypeSettings.SelnoTixOceanicV2_ascii;
                case SelnoTix.Business.Configuration.Model.MiniMapTypeSettings.DegreesV2:
                    return MiniMapTypeSettings.DegreesV2;
                default:
                    return MiniMapTypeSettings.None;
            }
        }

        /// <summary>
        /// Classic, FaaBasic, FaaVariant1, CommercialOperation and DeadHeadFlight map by name. Any
        /// other model value becomes Nothing, not Classic.
        /// </summary>
        public static TypeOfOperationSettings ConvertTypeOfOperation(SelnoTix.Business.Configuration.Model.TypeOfOperationSettings typeOfOperation)
        {
            switch (typeOfOperation)
            {
                case SelnoTix.Business.Configuration.Model.TypeOfOperationSettings.Classic: return TypeOfOperationSettings.Classic;
                case SelnoTix.Business.Configuration.Model.TypeOfOperationSettings.FaaBasic: return TypeOfOperationSettings.FaaBasic;
                case SelnoTix.Business.Configuration.Model.TypeOfOperationSettings.FaaVariant1: return TypeOfOperationSettings.FaaVariant1;
                case SelnoTix.Business.Configuration.Model.TypeOfOperationSettings.CommercialOperation:
                    return TypeOfOperationSettings.CommercialOperation;
                case SelnoTix.Business.Configuration.Model.TypeOfOperationSettings.DeadHeadFlight:
                    return TypeOfOperationSettings.DeadHeadFlight;
                default:
                    return TypeOfOperationSettings.Nothing;
            }
        }

        /// <summary>
        /// Off, Automatic, Manual, Callsign and Registration map by name. Any other value becomes
        /// BlankSignature, so an unmatched model value does not turn into Off.
        /// </summary>
        public static SignatureSettings ConvertSignatureSetting(SelnoTix.Business.Configuration.Model.SignatureSettings signatureSetting)
        {
            switch (signatureSetting)
            {
                case SelnoTix.Business.Configuration.Model.SignatureSettings.Off: return SignatureSettings.Off;
                case SelnoTix.Business.Configuration.Model.SignatureSettings.Automatic: return SignatureSettings.Automatic;
                case SelnoTix.Business.Configuration.Model.SignatureSettings.Manual: return SignatureSettings.Manual;
                case SelnoTix.Business.Configuration.Model.SignatureSettings.Callsign:
                    return SignatureSettings.Callsign;
                case SelnoTix.Business.Configuration.Model.SignatureSettings.Registration:
                    return SignatureSettings.Registration;
                default:
                    return SignatureSettings.BlankSignature;
            }
        }

        /// <summary>
        /// AllowAutoLogIn, NoAutoLogIn, AfterFirstLogIn, Fastfuel and ASSelect map by name.
        /// Anything else becomes None rather than NoAutoLogIn.
        /// </summary>
        public static AutoLogInSettings ConvertAutoLogInSettings(SelnoTix.Business.Configuration.Model.AutoLogInSettings autoLogInSettings)
        {
            switch (autoLogInSettings)
            {
                case SelnoTix.Business.Configuration.Model.AutoLogInSettings.AllowAutoLogIn: return AutoLogInSettings.AllowAutoLogIn;
                case SelnoTix.Business.Configuration.Model.AutoLogInSettings.NoAutoLogIn: return AutoLogInSettings.NoAutoLogIn;
                case SelnoTix.Business.Configuration.Model.AutoLogInSettings.AfterFirstLogIn: return AutoLogInSettings.AfterFirstLogIn;
                case SelnoTix.Business.Configuration.Model.AutoLogInSettings.Fastfuel:
                    return AutoLogInSettings.Fastfuel;
                case SelnoTix.Business.Configuration.Model.AutoLogInSettings.ASSelect:
                    return AutoLogInSettings.ASSelect;
                default:
                    return AutoLogInSettings.None;
            }
        }

        /// <summary>
        /// Values without a case become None.
        /// </summary>
        public static TypeOfFuelCheckSettings ConvertTypeOfFuelCheck(SelnoTix.Business.Configuration.Model.TypeOfFuelCheckSettings typeOfFuelCheck)
        {
            // The five matched members run from DisabledFuelCheck to Mandatory. An unmatched value
            // is not treated as DisabledFuelCheck.
            switch (typeOfFuelCheck)
            {
                case SelnoTix.Business.Configuration.Model.TypeOfFuelCheckSettings.DisabledFuelCheck: return TypeOfFuelCheckSettings.DisabledFuelCheck;
                case SelnoTix.Business.Configuration.Model.TypeOfFuelCheckSettings.FuelCheckNM: return TypeOfFuelCheckSettings.FuelCheckNM;
                case SelnoTix.Business.Configuration.Model.TypeOfFuelCheckSettings.FuelCheckMinutes: return TypeOfFuelCheckSettings.FuelCheckMinutes;
                case SelnoTix.Business.Configuration.Model.TypeOfFuelCheckSettings.Optional: return TypeOfFuelCheckSettings.Optional;
                case SelnoTix.Business.Configuration.Model.TypeOfFuelCheckSettings.Mandatory: return TypeOfFuelCheckSettings.Mandatory;
                default: return TypeOfFuelCheckSettings.None;
            }
        }
    }
}
