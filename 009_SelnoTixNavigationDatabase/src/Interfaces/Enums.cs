namespace SelnoTix.NavigationDatabase.Interfaces
{
    /// <summary>
    /// Airport type as stored in the Airport table's AirportType column.
    /// </summary>
    public enum AirportTypeEnum
    {
        Unknown = 0,
        AIRPORT = 1,
        Public = 1,
        AUR = 2,
        User = 3
    }

    /// <summary>
    /// How a SID/STAR part may be flown, from the ByATC column: freely, only when cleared by ATC,
    /// or both. Several names stand for one value, as the callers write them; WebAutorouteGenerator reads NoATC as a
    /// part the auto-route may not plan over, one flown by ATC.
    /// </summary>
    public enum ByATCType
    {
        NoReservation = 0,
        Not_ATC_Only = 0,
        NoATC = 1,
        ByATC = 1,
        BYATC = 1,
        ByATCOnly = 1,
        Both = 2
    }

    /// <summary>
    /// Preference class of an approach; lower values are chosen first.
    /// </summary>
    public enum ApproachCategory
    {
        Instrument = 0,
        Other = 1,
        FULLAPPROACH = 2,
        A = 3
    }

    /// <summary>
    /// Leg type of a procedure point, from the SIDSTARPoint table's LegType column; the legs
    /// that end at a manual termination are the ones the code tells apart.
    /// </summary>
    public enum ProcedureLegType
    {
        None = 0,
        ManualTermination,
        CourseToAltitude,
        VectorsToManualTermination,
        FixToManualTermination,
        HoldingToManualTermination
    }

    /// <summary>
    /// Kind of restricted airspace, from the RestrictiveAirspace table.
    /// </summary>
    public enum RestrictedAirspaceType
    {
        Unknown = 0,
        Restricted,
        Conditional,
        Danger,
        Military,
        Noxious,
        Prohibited,
        Temporary,
        Training,
        UAV,
        Warning
    }
}
