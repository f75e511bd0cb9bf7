/*
 * Checks the ConfigurationUtilities converters from the configuration model, aliased Model, to the
 * domain settings interfaces. It also checks ConfigurationHelper's enum conversions, which go by
 * member name with a fallback for unmatched values. MapSettingsTests writes a
 * CorporateSettings.xml for account EDDF, registers the token service and initialises the static
 * Config. It then reads map settings through GetMapUrlSettings, resetting the user and deleting
 * the folder in finally.
 */
using System;
using System.IO;
using ConfigurationUtilities;
using SelnoTix.Business.Configuration;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Tests.ASWebServices;
using SelnoTix.Domain.Configurations.Entity.Users;
using SelnoTix.Domain.Users;
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Utility.ASUnits.Currency;
using Xunit;
using Model = SelnoTix.Business.Configuration.Model;

namespace SelnoTix.Tests.ConfigurationHelpers
{
    public class ConfigurationConversionTests
    {
        // The configuration service's groups become the planner's settings entities.
        [Fact]
        public void SettingsGroupsBecomeDomainSettings()
        {
            // Only the alias and map type are set. The other checked values are compared against
            // the model's own defaults.
            var model = new Model.FeaturesSettings { CompanyFuelAlias = "Reserve", MiniMapType_v2 = Model.MiniMapTypeSettings.DegreesV2 };
            IEFeaturesSettings features = FeatureSettingsConverter.ConvertSettings(model);
            Assert.Equal("Reserve", features.CompanyFuelAlias);
            Assert.Equal(model.LocalTimeOnBool, features.LocalTimeOn);
            Assert.Equal(MiniMapTypeSettings.DegreesV2, features.MiniMapType);
            // CREW.csv visibility follows IsCrewCsvVisibleBool, with the file name matched
            // regardless of case.
            Assert.Equal(model.IsCrewCsvVisibleBool, features.IsDataEditorCsvVisible("CREW.csv"));

            IECurrencySettings currency = CurrencySettingsConverter.ConvertSettings(new Model.CurrencySettings { EuroRate = "2" });
            // The EuroRate string "2" reads back as 2.0 in Dollar, to six decimals.
            Assert.Equal(2.0, currency.EuroRate.In<Dollar>(), 6);
            Assert.Equal("usr", RiskAssessmentSettingsConverter.ConvertSettings(new Model.RiskAssessmentSettings { User = "usr" }).User);
            // A null settings group converts to null.
            Assert.Null(FuelPriceSettingsConverter.ConvertSettings(null));
        }

        // Enums go over by member name, every value the web configuration can hold among them; a value without a
        // case gets the fallback.
        [Fact]
        public void EnumsGoOverByNameWithAFallback()
        {
            Assert.Equal(MiniMapTypeSettings.SelnoTixOceanicV2_ascii, ConfigurationHelper.ConvertMiniMapType(Model.MiniMapTypeSettings.SelnoTixOceanicV2_ascii));
            // 99 has no member, so the fallback None is returned. For SignatureSettings the
            // fallback is BlankSignature.
            Assert.Equal(MiniMapTypeSettings.None, ConfigurationHelper.ConvertMiniMapType((Model.MiniMapTypeSettings)99));
            Assert.Equal(TypeOfFuelCheckSettings.Mandatory, ConfigurationHelper.ConvertTypeOfFuelCheck(Model.TypeOfFuelCheckSettings.Mandatory));
            Assert.Equal(SignatureSettings.BlankSignature, ConfigurationHelper.ConvertSignatureSetting((Model.SignatureSettings)99));
            Assert.Equal(AutoLogInSettings.ASSelect, ConfigurationHelper.ConvertAutoLogInSettings(Model.AutoLogInSettings.ASSelect));
            Assert.Equal(TypeOfOperationSettings.DeadHeadFlight, ConfigurationHelper.ConvertTypeOfOperation(Model.TypeOfOperationSettings.DeadHeadFlight));

            Assert.Equal(TypeOfOperationSettings.FaaBasic, ConfigurationHelper.ConvertTypeOfOperation(Model.TypeOfOperationSettings.FaaBasic));
            Assert.Equal(SignatureSettings.Automatic, ConfigurationHelper.ConvertSignatureSetting(Model.SignatureSettings.Automatic));
            Assert.Equal(AutoLogInSettings.AfterFirstLogIn, ConfigurationHelper.ConvertAutoLogInSettings(Model.AutoLogInSettings.AfterFirstLogIn));
            Assert.Equal(TypeOfFuelCheckSettings.FuelCheckNM, ConfigurationHelper.ConvertTypeOfFuelCheck(Model.TypeOfFuelCheckSettings.FuelCheckNM));
        }
    }

    /// <summary>
    /// Shares the WebServiceFactories collection with ConfigTests, so xUnit runs them one after
    /// another while they write the static factory and Config.
    /// </summary>
    [Collection("WebServiceFactories")]
    public class MapSettingsTests
    {
        // The map type that the account's company settings give the user reaches the map settings (a type with
        // the FIR map shows it). The tile addresses come from the flight planning program's MapSources settings, which
        // this machine has none of.
        [Fact]
        public void TheUsersMapTypeReachesTheMapSettings()
        {
            string shared = Path.Combine(Path.GetTempPath(), "p060", Guid.NewGuid().ToString("N"));
            File.WriteAllText(Path.Combine(Directory.CreateDirectory(Path.Combine(shared, "EDDF", "Configuration")).FullName, "CorporateSettings.xml"),
                "<CorporateSettings><SettingsDivision Name=\"Features\"><Setting Key=\"MiniMapType_v2\" Value=\"StreetsFir\"/></SettingsDivision></CorporateSettings>");
            // The account EDDF points at the folder that holds the CorporateSettings.xml written
            // above.
            var user = new EUser(1, new EUserName("pilot1"), "secret1", new EAccount(1, "EDDF", "Frankfurt Air", new ASDirectory(Path.Combine(shared, "EDDF")), false));
            WebServiceFactoryFacade.RegisterTokenService(StandIn.Url("TokenService"));
            Config.Initialize(new ConfigurationPrerequisites(new DirectoryInfo(shared), StandIn.Url("WebConfigurations"), Directory.CreateDirectory(Path.Combine(shared, "cache"))));
            try
            {
                IMapUrlSettings map = ConfigurationHelper.GetMapUrlSettings(user);
                // StreetsFir, a map type with the FIR map, gives DefaultShowFIRMap true. MapUIrl
                // stays null because no MapSources settings exist here.
                Assert.True(map.DefaultShowFIRMap);
                Assert.Null(map.MapUIrl);
            }
            finally
            {
                // Reset uses a User built from the same name, password and account as the EUser,
                // which identifies the configuration loaded above.
                Config.ResetUserConfiguration(new User("pilot1", "secret1", new Account("EDDF")));
                Directory.Delete(shared, true);
            }
        }
    }
}
