/*
 * Pairs the final reserve and the additional reserve, each as a mass and a time, with a settable
 * transaction controller.
 */
using SelnoTix.Utilities.ASDesignPatterns.TransactionControl;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Time;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IEReserveFuelSpecification
    {
        ASMass FinalReserveMass { get; set; }
        ASTime FinalReserveTime { get; set; }

        ASMass AdditionalReserveMass { get; set; }
        ASTime AdditionalReserveTime { get; set; }

        ITransactionController TransactionController { get; set; }
    }
}
