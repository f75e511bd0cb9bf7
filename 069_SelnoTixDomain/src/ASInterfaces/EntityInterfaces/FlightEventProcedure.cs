namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    /// <summary>
    /// Describes the different ways a flight can be flown
    /// </summary>
    public enum FlightEventProcedure
    {
        /// <summary>
        /// Values are explicit and not in declaration order: SID is 0, Normal is 1, STAR is 2;
        /// NotApplicable is -2.
        /// </summary>
        NotApplicable = -2,
        Normal = 1,
        SID = 0,
        STAR = 2,
        AIRPORT_DEPARTURE = 3,
        EnteredInAirspace = 4,
        NoValue = 5,
        OffBlock = 6,
        Takeoff = 7,
        Undefined = 8,
    }
}
