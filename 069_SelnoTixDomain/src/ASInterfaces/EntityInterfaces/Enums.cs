namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    /// <summary>
    /// Item 18 field keys of the flight plan. STAYINFO1 to STAYINFO9 are numbered slots.
    /// </summary>
    public enum Item18Fields
    {
        STS,
        PBN,
        EUR,
        NAV,
        COM,
        DAT,
        SUR,
        DEP,
        DEST,
        DOF,
        REG,
        EET,
        SEL,
        TYP,
        CODE,
        RVR,
        DLE,
        OPR,
        ORGN,
        PER,
        ALTN,
        RALT,
        TALT,
        RIF,
        RFP,
        RMK,
        STAYINFO1,
        STAYINFO2,
        STAYINFO3,
        STAYINFO4,
        STAYINFO5,
        STAYINFO6,
        STAYINFO7,
        STAYINFO8,
        STAYINFO9,
        CHART_REF = 35,
        INFO = 36,
        TITLE = 37,
        RMK_Staying = 38,
        COLE,
        DARKNESS,
        EETFIR,
        FAIR,
        NORM,
        ON_DEMAND_FA,
        PIC,
        RIFF,
        RVSM,
        SIC,
        // Keys of ICAOFlightPlanningLite's item-18 rules that no indicator names: its equipment rule's C branch and a DOF case of its own.
        C,
        DOF_STUB,
    }

    /// <summary>
    /// Which kind of procedure applies. None means there is no procedure.
    /// </summary>
    public enum ProcedureCodes
    {
        None,
        SID,
        STAR
    }

    /// <summary>
    /// Members have implicit values in declaration order. Do not reorder them if the values are
    /// stored.
    /// </summary>
    public enum NavPointType
    {
        VHF,
        Waypoint,
        NDB,
        Terminal,
        Unknown,
        UserDefined,
        // the types that NavLookup, the oceanic track parser and the route resolver give route points
        Airport,
        Fix,
        Navaid,
        Runway,
        RadarPosition,
        Position,
        SpeedChange,
        FlightLevelChange
    }

    /// <summary>
    /// Where a route point came from while the route was being built.
    /// </summary>
    public enum NavPointSource
    {
        Waypoint,
        WaypointEx,
        SIDPoint,
        STARPoint,
        Absolute,
        Airway,
        AirwayConnectorPoint,
        Departure,
        Destination,
        Unknown,
        // the sources that NavLookup and the route resolver map to and from the resolver's PointSource
        Area, Department, FIR, Flow, SID, Star, Database, User,
        Arinc424, EurDABS, Icao, NavCanada, SystemAccount, Admin, Aixm20, Aixm45, Aixm51
    }

}
