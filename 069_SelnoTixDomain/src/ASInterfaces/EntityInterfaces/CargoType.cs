namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    /// <summary>
    /// Luggage is the default value, being first.
    /// </summary>
    public enum CargoType
    {
        Luggage, Cargo,
        Load = 2,
    }
}
