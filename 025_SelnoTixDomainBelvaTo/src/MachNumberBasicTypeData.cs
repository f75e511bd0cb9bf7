/*
 * Pairs an estimated and an actual Mach number, each held as MachNumberTypeData.
 */
namespace SelnoTix.Domain.BelvaTo
{
    public struct MachNumberBasicTypeData
    {
        public MachNumberTypeData EstimatedMachNumber;
        public MachNumberTypeData ActualMachNumber;
    }
}
