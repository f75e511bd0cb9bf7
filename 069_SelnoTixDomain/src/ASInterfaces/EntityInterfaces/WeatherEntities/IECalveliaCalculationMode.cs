namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces.WeatherEntities
{
    /// <summary>
    /// Selects how the CALVELIA calculator averages wind along a segment.
    /// </summary>
    public interface IECalveliaCalculationMode
    {
        /// <summary>
        /// Flag determining if only a single mean wind value is used, or if a weighted windspeed calculation
        /// of multiple wind measurements are used
        /// </summary>
        bool MultiplePointAverageWind { get; set; }
    }
}
