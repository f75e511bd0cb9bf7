namespace SelnoTix.Domain.ASInterfaces.SettingsInterfaces
{
    /// <summary>
    /// IEFuelPriceSettings
    /// -------------------------
    /// Fuel price settings.
    /// </summary>
    public interface IEFuelPriceSettings
    {
        /// <summary>
        /// When false, route compare uses a price other than the global fuel price.
        /// </summary>
        bool ShouldUseGlobalFuelPriceForRouteCompare { get; set; }
    }
}
