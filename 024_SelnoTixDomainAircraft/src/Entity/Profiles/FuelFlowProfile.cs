namespace SelnoTix.Domain.Aircraft.Entity.Profiles
{
    /// <summary>
    /// Selects the point at which the holding fuel flow is taken.
    /// </summary>
    public enum FuelFlowProfile
    {
        None,
        Feet1500,
        TopofDescent
    }
}
