namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    /// <summary>
    /// Kinds of load an aircraft load value can stand for; numbering starts at 1, so the default
    /// value 0 is not a member.
    /// </summary>
    public enum ELoadTypes
    {
        Cargo = 1,

        Payload,

        ZeroFuelMass,
        CargoLoadType1 = Cargo,
        PassengerAndCargoLoad = Payload,
        PassengerPriorityLoad = 4,
    }
}
