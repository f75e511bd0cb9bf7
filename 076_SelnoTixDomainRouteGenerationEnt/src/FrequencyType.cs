/*
 * Lists the kinds of radio frequency an airport may publish, from CTAF, ground and tower through
 * ATIS and approach to emergency and helicopter frequencies. Members take their numbers from
 * declaration order, so inserting a member shifts the number of every member after it.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public enum FrequencyType
    {
        CTAF,
        Ground,
        Tower,
        Clearance,
        Unicom,
        ATIS,
        Approach,
        Arrival,
        Departure,
        RampControl,
        Radar,
        Radio,
        Information,
        Operation,
        Director,
        Control,
        AreaControlCenter,
        AirliftCommandPost,
        ASOS,
        AWIB,
        AWOS,
        AWIS,
        Terminal,
        FlightServiceStation,
        TerminalArea,
        ClearencePreTaxi,
        TerminalControlArea,
        Emergency,
        GateControl,
        HelicopterFrequency
    }
}
