using SelnoTix.Utility.ASUnits.Currency;

namespace SelnoTix.Domain.ASInterfaces.SettingsInterfaces
{
    /// <summary>
    /// IECurrencySettings
    /// -------------------------
    /// Currency conversion settings.
    /// </summary>
    public interface IECurrencySettings
    {
        /// <summary>
        /// Typed as ASMoney rather than a plain number.
        /// </summary>
        ASMoney EuroRate { get; set; }
    }
}
