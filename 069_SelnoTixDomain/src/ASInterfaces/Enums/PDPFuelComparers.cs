namespace SelnoTix.Domain.ASInterfaces.Enums
{
    /// <summary>
    /// Selects the fuel comparison.
    /// </summary>
    public enum PDPFuelComparers
    {
        ///the initial value, after the evaluation has this value been overwritten
        TripContingencyFinalReservesFuelComparer = 0, 

        ///used in strict mode
        TotalFuelComparer = 1,

        // The names FlightPlanning's PDP comparer factory gives them.
        TripContingencyFinalReservesFuel = TripContingencyFinalReservesFuelComparer,
        TotalFuel = TotalFuelComparer,
        Default = TripContingencyFinalReservesFuelComparer
    }
}
