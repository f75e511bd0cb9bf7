/*
 * Holds taxi fuel as ASMass and taxi times as plain integers, with defaults for the outbound pair
 * and a settable transaction controller.
 */
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utilities.ASDesignPatterns.TransactionControl;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IETaxiSpecification
    {
        ASMass FuelOut { get; set; }
        ASMass DefaultFuelOut { get; set; }
        ASMass FuelIn { get; set; }
        int TimeOut { get; set; }
        int DefaultTimeOut { get; set; }
        int TimeIn { get; set; }
        ITransactionController TransactionController { get; set; }
    }
}
