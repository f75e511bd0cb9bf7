/*
 * Holds an aircraft's cargo compartments and spreads cargo and luggage weight over them through an
 * auto-load strategy chosen at construction, either Sequential or BestCG. The totals walk the
 * compartments and sum one value from each. Remove does not change compartments itself: it
 * computes new category totals and hands them back to SetWeight, which clears a category and lets
 * the strategy place the new total. Members that change weights first call valid(), which fails
 * when StructuralItems is null.
 */
using SelnoTix.Domain.Aircraft.Entity.Autoload.Cargo;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utilities.ASDesignPatterns.TransactionControl;
using System;

namespace SelnoTix.Domain.Aircraft
{
    public class ECargoCompartmentList : EStructuralItemList<ECargoCompartment> , IECargoCompartmentList
    {
        /// <summary>
        /// Set only by the two-argument constructor; SetWeight(weight, type), AddWeight and Remove
        /// call into it, so they need a list built that way.
        /// </summary>
        private IECargoAutoLoadStrategy cargoStrategy;

        public ECargoCompartmentList()
        {
            
        }

        public ECargoCompartmentList(IEAircraftState acState, CargoStrategyType strat)
        {
            if(strat == CargoStrategyType.Sequential)
            {
                this.cargoStrategy = new ESequentialCargoStrategy(acState, this);
            }
            else if(strat == CargoStrategyType.BestCG)
            {
                this.cargoStrategy = new ECargoBestCGStrategy(acState, this);
            }
            else
                throw new NotSupportedException("Strategy type not supported");

        }

        public bool SetWeight(ASMass weight, CargoType type)
        {
            using (new ASAutoOperationTransaction(this, "Settting cargo weight"))
            {
                // valid() fails only when StructuralItems is null, and in that case the method
                // throws rather than returning false.
                if (!this.valid())
                    this.throwCargoCompartmentNotInitializedException();

                bool retVal = false;

                // A null weight returns false without clearing anything.
                if (weight != null)
                {
                    // The category is cleared first, so the strategy places the new amount as a
                    // replacement and not on top of what is loaded. Any type other than Cargo
                    // clears luggage.
                    if (type == CargoType.Cargo)
                    {
                        this.RemoveAllCargo();
                    }
                    else
                        this.RemoveAllLuggage();

                    retVal = this.cargoStrategy.Add(weight, type);
                }

                return retVal;
            }
        }

        /// <summary>
        /// For manual weight configuration of Cargo fill Level
        /// Employs no logic on fill level.
        /// </summary>
        public bool SetWeight(ECargoCompartment compartment, ASMass weight, CargoType type)
        {
            using (ASAutoOperationTransaction transaction = new ASAutoOperationTransaction(this, "Settting cargo weight"))
            {
                if (!this.valid())
                    this.throwCargoCompartmentNotInitializedException();

                bool retVal = false;

                // Writes straight into the given compartment without asking the strategy. Any type
                // other than Cargo goes to luggage, and the result is true whenever no exception
                // is thrown.
                if (type == CargoType.Cargo)
                {
                    compartment.CargoWeight = weight;
                    retVal = true;
                }
                else
                {
                    compartment.LuggageWeight = weight;
                    retVal = true;
                }
                transaction.Commit();
                return retVal;
            }
        }

        public bool AddWeight(ASMass weight, CargoType type)
        {

            if (!this.valid())
                this.throwCargoCompartmentNotInitializedException();

            // Unlike SetWeight, nothing is cleared, so the strategy adds this weight to what is
            // already loaded.
            return cargoStrategy.Add(weight, type);
        }

        public void RemoveAllLuggage()
        {
            using (new ASAutoOperationTransaction(this, "RemoveAllLuggage"))
            {
                foreach (ECargoCompartment cc in this)
                {
                    cc.LuggageWeight = ASMass.Create();
                }
            }
        }

        public void RemoveAllCargo()
        {
            foreach (ECargoCompartment cc in this)
            {
                cc.CargoWeight = ASMass.Create();
            }
        }

        public ASMass TotalCargoLuggageWeight()
        {
            ASMass retVal = ASMass.Create();

            foreach (ECargoCompartment cc in this)
            {
                // Each compartment's calculateWeight supplies its combined figure, unlike the two
                // totals below, which each read a single property.
                retVal += cc.calculateWeight();
            }

            return retVal;
        }

        public ASMass TotalLuggageWeight()
        {
            ASMass retVal = ASMass.Create();

            foreach (ECargoCompartment cc in this)
            {
                retVal += cc.LuggageWeight;
            }

            return retVal;
        }

        public ASMass TotalCargoWeight()
        {
            ASMass retVal = ASMass.Create();

            foreach (ECargoCompartment cc in this)
            {
                retVal += cc.CargoWeight;
            }

            return retVal;
        }

        public ASMass TotalRemainingCapacity()
        {
            ASMass retVal = ASMass.Create();

            foreach (ECargoCompartment cc in this)
            {
                retVal += cc.FreeSpaceAvailable();
            }

            return retVal;
        }

        /// <summary>
        /// Works by totals, so the strategy may lay the weight out differently, not just shrink it
        /// in place. Example: with cargo 500 and luggage 200, removing 100 cargo calls SetWeight
        /// with 200 luggage and then with 400 cargo.
        /// </summary>
        public void Remove(ASMass weightToRemove, CargoType type)
        {

            ASMass cargoWeight = this.TotalCargoWeight();
            ASMass luggageWeight = this.TotalLuggageWeight();

            if (type == CargoType.Cargo)
            {
                // Removing more than is loaded throws before any compartment is changed.
                if (this.TotalCargoWeight() < weightToRemove)
                    this.ThrowCouldNotRemoveCargoLuggageException();

                cargoWeight = cargoWeight - weightToRemove;


            }
            else if (type == CargoType.Luggage)
            {
                if (this.TotalLuggageWeight() < weightToRemove)
                    this.ThrowCouldNotRemoveCargoLuggageException();

                luggageWeight -= weightToRemove;

            }
            else
                throw new NotImplementedException();

            // Both categories are set again, luggage first, even though only one total changed.
            this.SetWeight(luggageWeight, CargoType.Luggage);
            this.SetWeight(cargoWeight, CargoType.Cargo);


        }

        private bool valid()
        {
            if (this.StructuralItems == null)
                return false;
            return true;
        }

        private void throwCargoCompartmentNotInitializedException()
        {
            throw new ASAircraftException(SeverityLevel.Error,
                Ressources.StringRessource.ERR_CARGOCOMPARTMENTLIST_NOT_INITIALIZED,
                null, this);
        }

        private void ThrowCouldNotRemoveCargoLuggageException()
        {
            throw new ASAircraftConstraintException(SeverityLevel.Error,
                Ressources.StringRessource.ERR_COULD_NOT_REMOVE_CARGO_LUGGAGE, null, this);
        }
    }
}
