namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    /// <summary>
    /// Luggage is the default value, being first.
    /// </summary>
    public enum CargoType
    {
        Luggage, Cargo,
        Load = 2,
        // The mass-and-balance page's names: a compartment's weight as entered, heavy cargo and luggage. The
        // weight entered is the hold's cargo: the page then turns standard luggage off, which clears all luggage.
        Precise = Cargo,
        CargoHeavy = Cargo,
        CargoLuggage = Luggage,
    }
}
