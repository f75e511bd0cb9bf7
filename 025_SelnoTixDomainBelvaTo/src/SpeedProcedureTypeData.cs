/*
 * Speed schedule for one flight phase: procedure text, cost index, Mach number, and indicated and
 * true airspeeds, each with an optional correction.
 */
namespace SelnoTix.Domain.BelvaTo
{
    public struct SpeedProcedureTypeData
    {
        public string[] SpeedProcedure;
        public string Procedure;
        public CostIndexTypeData CostIndexTypeData;
        public MachNumberTypeData MachNumberTypeData;
        public SpeedTypeData IndicatedAirSpeedTypeData;
        public SpeedTypeData TrueAirSpeedTypeData;
    }
}
