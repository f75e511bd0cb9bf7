using System;
using SelnoTix.Utilities.ASDesignPatterns.TransactionControl;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Domain.Aircraft.Ressources;

namespace SelnoTix.Domain.Aircraft
{
    /// <summary>
    /// Defines the Cargo Compartment for a given Aircraft Type
    /// </summary>
    public class ECargoCompartment : ECompartment
    {
        #region Local Members
        /// <summary>
        /// Contains the current cargo weight
        /// </summary>
        private ASMass cargoWeight;
        /// <summary>
        /// Contains the current luggage weight
        /// </summary>
        private ASMass luggageWeight;
        #endregion

        #region Constructors

        /// <summary>
        /// Allows for an instance to be created without constraints from <see cref="ECargoCompartmentSpecification"/>
        /// </summary>
        public ECargoCompartment()
        {
            // Both weights start at zero kilograms, so calculateWeight and FreeSpaceAvailable have
            // values to add up from the start.
            cargoWeight = ASMass.Create< Kilogram>(0);
            luggageWeight = ASMass.Create<Kilogram>(0);
        }
        /// <summary>
        /// Creates a new <see cref="ECargoCompartment "/> object
        /// </summary>
        /// <param name="spec"> <see cref="ECargoCompartmentSpecification "/> constraints for an instance</param>
        public ECargoCompartment(ECargoCompartmentSpecification spec) :base(spec)
        {
            cargoWeight = ASMass.Create<Kilogram>(0);
            luggageWeight = ASMass.Create<Kilogram>(0);
        }

        #endregion

        #region Properties
        /// <summary>
        /// Luggage weight property
        /// </summary>
        public ASMass LuggageWeight
        {
            get
            {
                return luggageWeight;
            }
            set
            {
                // Assigning the current value does nothing: no limit check runs and no transaction
                // is opened.
                if (luggageWeight != value)
                {
                    // Only the change is checked against free space, which cargo and luggage
                    // share. With a limit of 1000, cargo 600 and luggage 300, free space is 100,
                    // so raising luggage to 380 (change 80) passes and raising it to 420 (change
                    // 120) throws.
                    if (value - luggageWeight <= FreeSpaceAvailable())
                    {
                        // The field is set inside a transaction on "LuggageWeight", and Commit
                        // runs only after the assignment.
                        using (var Tx = ASPropertyAutoTransaction.BeginTransaction(this, new string[] { "LuggageWeight" }))
                        {
                            luggageWeight = value;
                            Tx.Commit();
                        }
                    }
                    else
                    {
                        throwMaxWeightException(value);
                    }
                }
            }
        }
        /// <summary>
        /// Cargo weight property
        /// </summary>
        public ASMass CargoWeight
        {
            get
            {
                return cargoWeight;
            }
            set
            {
                if (cargoWeight != value)
                {
                    if (value - cargoWeight <= FreeSpaceAvailable())
                    {
                        using (var Tx = ASPropertyAutoTransaction.BeginTransaction(this, new string[] { "CargoWeight" }))
                        {
                            cargoWeight = value;
                            Tx.Commit();
                        }
                    }
                    else
                    {

                        throwMaxWeightException(value);
                    }
                }
            }
        }
        #endregion

        #region Methods
        /// <summary>
        /// Returns the calculated weight of both cargo and luggage
        /// </summary>
        /// <returns></returns>
        public override ASMass calculateWeight()
        {
            return CargoWeight + LuggageWeight;
        }
        /// <summary>
        /// Returns the available free space for both luggage and cargo
        /// </summary>
        /// <returns> an <see cref="ASMass"/> containing the available space</returns>
        public ASMass FreeSpaceAvailable()
        {
            // One limit, MaxCargoWeight, covers cargo and luggage together. This needs a
            // specification of type ECargoCompartmentSpecification.
            return ((ECargoCompartmentSpecification)this.Specification).MaxCargoWeight - (CargoWeight + LuggageWeight);
        }
        /// <summary>
        /// Tries to add a given amount of cargo 
        /// </summary>
        /// <param name="cargoToAdd"> The amount of cargo to add</param>
        /// <returns> the remaining cargo that could not be added due to constraintss</returns>
        public ASMass TryCargoAdd(ASMass cargoToAdd)
        {
            // This fills as much as fits and reports the rest. With free space 100, adding 150
            // raises cargo by 100 and returns 50.
            if (cargoToAdd <= FreeSpaceAvailable())
            {
                CargoWeight = cargoWeight + cargoToAdd;
                return ASMass.Create<Kilogram>(0);
                
            }
            else
            {
                // Free space is read before the setter changes the totals, because afterwards
                // FreeSpaceAvailable returns zero.
                var remCargo = FreeSpaceAvailable();
                CargoWeight = cargoWeight + FreeSpaceAvailable();
                return cargoToAdd - remCargo;
            }
        }
        /// <summary>
        /// Tries to add a given amount of luggage
        /// </summary>
        /// <param name="luggageToAdd"> The amount of luggage to add</param>
        /// <returns>the remaining cargo that could not be added due to constraintss</returns>
        public ASMass TryLogageAdd(ASMass luggageToAdd)
        {
            if (luggageToAdd <= FreeSpaceAvailable())
            {
                LuggageWeight = luggageToAdd + LuggageWeight; 
                return ASMass.Create<Kilogram>(0);

            }
            else
            {
                var remCargo = FreeSpaceAvailable();
                LuggageWeight = LuggageWeight + FreeSpaceAvailable();
                return luggageToAdd - remCargo ;
            }
        }
        /// <summary>
        /// Tries to remove a given amount of luggage
        /// </summary>
        /// <param name="luggageToRemove"> The amount of luggage to remove</param>
        /// <returns>the remaining luggage in case it is below 0</returns>
        public ASMass TryLuggageRemove(ASMass luggageToRemove)
        {
            // Luggage never goes below zero. With 40 on board, removing 60 leaves 0 and returns
            // the 20 that could not be removed.
            if (luggageToRemove <= LuggageWeight)
            {
                LuggageWeight =  LuggageWeight - luggageToRemove;
                return ASMass.Create<Kilogram>(0);

            }
            else
            {
                ASMass remLuggage = luggageToRemove - LuggageWeight;
                LuggageWeight =  ASMass.Create<Kilogram>(0);
                return remLuggage;
            }
        }

        /// <summary>
        /// The stored weight stays unchanged. The message gives the requested value and the current
        /// free space.
        /// </summary>
        private void throwMaxWeightException(ASMass value)
        {
            var message = String.Format(StringRessource.ERR_CARGO_LUGGAGE_WEIGHT_EXCEEDED, value, this.FreeSpaceAvailable());
            throw new ASAircraftConstraintException(SeverityLevel.Critical, message, null, this);
        }

        #endregion

        #region Implementation of ECompartment Members

        /// <summary>
        /// Attach handlers when EStructuralItem changes
        /// </summary>
        protected override void OnSubjectChanged()
        {

        }
        /// <summary>
        /// Indicates whether the cargo compartment has free space available
        /// </summary>
        public override bool HasFreeSpace
        {
            get
            {
                return FreeSpaceAvailable() == ASMass.Create() ? false : true;
            }
        }

        #endregion
    }
}
