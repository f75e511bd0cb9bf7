namespace SelnoTix.Utility.AutoFastrouting.Model.Interface
{
    /// <summary>
    /// What the route generation minimises: the distance, or the time with the winds (the wind-corrected
    /// CALVELIA distance).
    /// </summary>
    public enum CalculationMethod
    {
        ShortestDistance,
        ShortestTime,
        Distance = ShortestDistance,
        CALVELIA = ShortestTime,
        // The names the auto-fastrouting wrapper reads: Random for the wind-corrected method, City for the distance.
        Random = ShortestTime,
        City = ShortestDistance
    }
}
