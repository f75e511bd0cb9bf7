/*
 * Defines the option enums for calculation method, limit setting, route segment type and start
 * item type, with the last placed in the Interfaces namespace.
 */
using System;

namespace SelnoTix.Legacy.AutoFastroutingWrapper
{
    /// <summary>
    /// Random aliases CALVELIA at value 0, so ToString on that value may print either name.
    /// </summary>
    public enum WrapperCalculationMethod
    {
        CALVELIA,
        Distance,
        // The name the generator reads for the wind-corrected method.
        Random = CALVELIA
    }

    public enum LimitSetting
    {
        Normal,
        Quick,
        Default
    }

    public enum AutorouteSegmentType
    {
        Airway,
        DCT,
        NAT,
        Random,
        SRS,
        AUSOTS,
        PACOTS
    }
}

namespace SelnoTix.Legacy.AutoFastroutingWrapper.Interfaces
{
    public enum AutorouteWrapperStartItemType
    {
        Airport,
        Waypoint,
        UserDefinedWaypoint
    }
}
