using SelnoTix.Utilities.ASDesignPatterns.TransactionControl;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.ASMass;
using System.ComponentModel;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    /// <summary>
    /// Interface representing an aircraft state object.
    /// Its the state of the aircaft needed for calculation.
    /// </summary>
    public interface IEAircraftState
    {
		/// <summary>
		/// The aircraft this state was created for.
		/// </summary>
		IEAircraft Aircraft { get; }

		/// <summary>
		/// Calculates the center of gravity for the current state of the aircraft
		/// </summary>
		/// <returns>Measurement object</returns>
		Measurement<IUnit> CalculateCenterOfGravity();

		/// <summary>
		/// Calculates the aft center of gravity for the current state of the aircraft
		/// </summary>
		/// <returns>Measurement object</returns>
		Measurement<IUnit> CalculateMinArm();
        
		/// <summary>
		/// Calculates the fwd center of gravity for the current state of the aircraft
		/// </summary>
		/// <returns>Measurement object</returns>
		Measurement<IUnit> CalculateMaxArm();
        
		/// <summary>
		/// Calculates the total moment for the current state of the aircraft
		/// </summary>
		/// <returns>Measurement object</returns>
		Measurement<IUnit> CalculateTotalMoment();
        
		/// <summary>
		/// Calculates the total weight for the current state of the aircraft
		/// </summary>
		/// <returns>ASMass object</returns>
		ASMass CalculateTotalWeight();

		/// <summary>
		/// Operating Arm
		/// </summary>
		double DryEmptyArm { get; }

		/// <summary>
		/// Dry empty mass, the mass that goes with DryEmptyArm.
		/// </summary>
		ASMass DryEmptyMass { get; }

		/// <summary>
		/// Dry operating mass for the given load type.
		/// </summary>
		ASMass GetDryOperationMass( IELoadType loadType );

		/// <summary>
		/// Creates a separate state for the given remaining fuel.
		/// </summary>
		IEAircraftState CreateSpecificFuelState(ASMass remainingFuel);

		/// <summary>
		/// Method for retrieving the PropertyChangedEventHandler
		/// </summary>
		/// <returns>PropertyChangedEventHandler</returns>
		PropertyChangedEventHandler GetPropertyEventHandler();

		/// <summary>
		/// Gets the zero fuel weight fo the aircraft
		/// </summary>
		/// <returns>ASMass object</returns>
		ASMass GetZeroFuelMass();

		/// <summary>
		/// Method for checking if the aircraft is balanced
		/// </summary>
		/// <returns>True or false</returns>
		bool IsBalanced();

		/// <summary>
		/// Raised when state properties change; GetPropertyEventHandler gives a handler for this.
		/// </summary>
		event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// These setters attach a transaction controller to configuration, profile or structure
        /// changes and report success.
        /// </summary>
        bool SetConfigurationPropertySubject(ITransactionController subject);

        bool SetProfilePropertySubject(ITransactionController transactionController);

        bool SetStructurePropertySubject(ITransactionController transactionController);

        /// <summary>
        /// Structure of the aircraft used in this state.
        /// </summary>
        IEStructure Structure { get; }

        /// <summary>
        /// The only current item that can be set directly.
        /// </summary>
        IEAircraftConfiguration CurrentConfiguration { get; set; }

        IEAircraftClimbProfile CurrentClimbProfile { get; }

        IEAircraftCruiseProfile CurrentCruiseProfile { get; }

        IEAircraftDescendProfile CurrentDescendProfile { get; }

        /// <summary>
        /// Controller for transactional changes on this state.
        /// </summary>
        ITransactionController TransactionController { get; set; }

    }
}
