using ConfigurationUtilities;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Utility.ASUnits.Currency;
using Xunit;
using Model = SelnoTix.Business.Configuration.Model;

namespace SelnoTix.Tests.ConfigurationHelpers
{
    public class ConfigurationConversionTests
    {
        // J6: the configuration service's groups become the planner's settings entities.
        [Fact]
        public void SettingsGroupsBecomeDomainSettings()
        {
            var model = new Model.FeaturesSettings { CompanyFuelAlias = "Reserve", MiniMapType_v2 = Model.MiniMapTypeSettings.DegreesV2 };
            IEFeaturesSettings features = FeatureSettingsConverter.ConvertSettings(model);
            Assert.Equal("Reserve", features.CompanyFuelAlias);
            Assert.Equal(model.LocalTimeOnBool, features.LocalTimeOn);
            Assert.Equal(MiniMapTypeSettings.DegreesV2, features.MiniMapType);
            Assert.Equal(model.IsCrewCsvVisibleBool, features.IsDataEditorCsvVisible("CREW.csv"));

            IECurrencySettings currency = CurrencySettingsConverter.ConvertSettings(new Model.CurrencySettings { EuroRate = "2" });
            Assert.Equal(2.0, currency.EuroRate.In<Dollar>(), 6);
            Assert.Equal("usr", RiskAssessmentSettingsConverter.ConvertSettings(new Model.RiskAssessmentSettings { User = "usr" }).User);
            Assert.Null(FuelPriceSettingsConverter.ConvertSettings(null));
        }

        // J5: enums go over by member name; a value without a case gets the fallback.
        [Fact]
        public void EnumsGoOverByNameWithAFallback()
        {
            Assert.Equal(MiniMapTypeSettings.SelnoTixOceanicV2_ascii, ConfigurationHelper.ConvertMiniMapType(Model.MiniMapTypeSettings.SelnoTixOceanicV2_ascii));
            Assert.Equal(MiniMapTypeSettings.None, ConfigurationHelper.ConvertMiniMapType(Model.MiniMapTypeSettings.StreetsFir));
            Assert.Equal(TypeOfFuelCheckSettings.Mandatory, ConfigurationHelper.ConvertTypeOfFuelCheck(Model.TypeOfFuelCheckSettings.Mandatory));
            Assert.Equal(SignatureSettings.BlankSignature, ConfigurationHelper.ConvertSignatureSetting((Model.SignatureSettings)99));
            Assert.Equal(AutoLogInSettings.ASSelect, ConfigurationHelper.ConvertAutoLogInSettings(Model.AutoLogInSettings.ASSelect));
            Assert.Equal(TypeOfOperationSettings.DeadHeadFlight, ConfigurationHelper.ConvertTypeOfOperation(Model.TypeOfOperationSettings.DeadHeadFlight));
        }
    }
}
