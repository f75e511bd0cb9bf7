namespace SelnoTix.Domain.Aircraft.Entity.Profiles
{
    /// <summary>
    /// Selects the point at which the holding fuel flow is taken.
    /// </summary>
    public enum FuelFlowProfile
    {
        None,
        Feet1500,
        TopofDescent,
        ABHOLDFF_KG_PER_HOUR = 3,
        ABHOLDFF_PERCENTAGE_OF_CRUISE_FF = 4,
        Average = 5,
        // FlightPlanning's fuel view: the two holding profiles it offers, and Both (which keeps the flight's)
        BEST_ENDURANCE,
        OPERATIONAL,
        Both,
    }
}
