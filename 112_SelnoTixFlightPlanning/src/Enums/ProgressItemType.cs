namespace SelnoTix.FlightPlanning.Enums
{
    /// <summary>
    /// Progress item types used for keeping correct count for progress items
    /// </summary>
    public enum ProgressItemType
    {
        /// <summary>
        /// default value for no progress
        /// </summary>
        None = 0,
        /// <summary>
        /// progress on calculation for flights calculating
        /// </summary>
        FlightDataCalculation = 1,
        /// <summary>
        /// progress for SingleEngineOperations calculation
        /// </summary>
        SingleEngineOperationsCalculation = 2,
        /// <summary>
        /// Progress for Gridmoracalculation. GridMoraChunks count will be included in
        /// Progress bar
        /// </summary>
        GridMoraCalculation = 3,
        /// <summary>
        /// Progress for PDPPointCalculation
        /// </summary>
        PDPPointCalculation = 4
    }
}
