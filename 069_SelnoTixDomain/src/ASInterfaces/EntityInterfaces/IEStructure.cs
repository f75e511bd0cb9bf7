/*
 * Describes an aircraft structure that holds cargo, fuel tank, passenger and crew compartment
 * lists and computes total weight and traffic load. Through its base interfaces it takes part in
 * transactions and raises property-change notifications.
 */
using System.ComponentModel;
using SelnoTix.Utilities.ASDesignPatterns.TransactionControl;
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IEStructure : INotifyPropertyTransactionEnabledObject, ITransactionEnabledObject, INotifyPropertyChanged
    {
        IECargoCompartmentList CargoCompartmentList { get; }
        IEFuelTankList FuelTankList { get; }
        IEPaxCompartmentList PaxCompartmentList { get; }

        /// <summary>
        /// TotalWeight and CalculateTrafficLoad are methods, not properties, so each call computes
        /// the value.
        /// </summary>
        ASMass TotalWeight();

        ASMass CalculateTrafficLoad();
        IECrewCompartmentList CrewCompartmentList { get; }
    }
}
