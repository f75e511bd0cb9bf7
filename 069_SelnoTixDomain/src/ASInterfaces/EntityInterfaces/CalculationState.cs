/*
 * States of a calculation: undefined, nothing to do, calculation, or recalculation.
 */
namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public enum CalculationState
    {
        Undefined,
        NothingToDo,
        Calculation,
        Recalculation
    }
}
