using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Utility.ASUnits.Currency;

namespace SelnoTix.Domain.Configurations.Entity.Settings
{
    /// <summary>
    /// The company's currency settings: the euro rate, kept as an amount in dollars.
    /// </summary>
    public class ECurrencySettings : IECurrencySettings
    {
        public ASMoney EuroRate { get; set; }
    }

    /// <summary>
    /// The company's fuel price settings.
    /// </summary>
    public class EFuelPriceSettings : IEFuelPriceSettings
    {
        public bool ShouldUseGlobalFuelPriceForRouteCompare { get; set; }
    }

    /// <summary>
    /// The company's document layout settings.
    /// </summary>
    public class EDocumentLayoutSettings : IEDocumentLayoutSettings
    {
        public string LoadsheetLayoutVersion { get; set; }
    }

    /// <summary>
    /// The flight agenda login of the company.
    /// </summary>
    public class EFlightAgendaSettings : IFlightAgendaSettings
    {
        public string User { get; set; }
        public string Password { get; set; }
    }

    /// <summary>
    /// The risk assessment login of the company.
    /// </summary>
    public class ERiskAssessmentSettings : IRiskAssessmentSettings
    {
        public string User { get; set; }
        public string Password { get; set; }
    }
}
