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
        // 112's names of the load types (NOZFW: the zero fuel mass that the user enters).
        CargoType = Cargo,
        PayloadType = Payload,
        ZeroFuelMassType = ZeroFuelMass,
        NOZFW = ZeroFuelMass
    }
}
