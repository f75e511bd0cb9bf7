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
            var model = new Model.FeaturesSettings { CompanyFuelAlias = "Reserve", MiniMapType_v2 = Model.MiniMapTypeSettings.SatelliteFir };
            IEFeaturesSettings features = FeatureSettingsConverter.ConvertSettings(model);
            Assert.Equal("Reserve", features.CompanyFuelAlias);
            Assert.Equal(model.LocalTimeOnBool, features.LocalTimeOn);
            Assert.Equal(MiniMapTypeSettings.SatelliteFir, features.MiniMapType);
            Assert.Equal(model.IsCrewCsvVisibleBool, features.IsDataEditorCsvVisible("CREW.csv"));
            Assert.Equal(model.SelectedFuelCheck(), features.SelectedFuelCheck());

            IECurrencySettings currency = CurrencySettingsConverter.ConvertSettings(new Model.CurrencySettings { EuroRate = "2" });
            Assert.Equal(2.0, currency.EuroRate.In<Dollar>(), 6);
            Assert.Equal("usr", RiskAssessmentSettingsConverter.ConvertSettings(new Model.RiskAssessmentSettings { User = "usr" }).User);
            Assert.Null(FuelPriceSettingsConverter.ConvertSettings(null));
        }

        // J5: enums go over by member name; a value the domain lacks gets the domain's fallback.
        [Fact]
        public void EnumsGoOverByNameWithAFallback()
        {
            Assert.Equal(MiniMapTypeSettings.StreetsFir, ConfigurationHelper.ConvertMiniMapType(Model.MiniMapTypeSettings.StreetsFir));
            Assert.Equal(MiniMapTypeSettings.Default, ConfigurationHelper.ConvertMiniMapType((Model.MiniMapTypeSettings)99));
            Assert.Equal(TypeOfFuelCheckSettings.FuelCheckNM, ConfigurationHelper.ConvertTypeOfFuelCheck(Model.TypeOfFuelCheckSettings.FuelCheckNM));
            Assert.Equal(SignatureSettings.Off, ConfigurationHelper.ConvertSignatureSetting((Model.SignatureSettings)99));
            Assert.Equal(AutoLogInSettings.AfterFirstLogIn, ConfigurationHelper.ConvertAutoLogInSettings(Model.AutoLogInSettings.AfterFirstLogIn));
            Assert.Equal(TypeOfOperationSettings.FaaVariant1, ConfigurationHelper.ConvertTypeOfOperation(Model.TypeOfOperationSettings.FaaVariant1));
        }
    }
}
