/*
 * Holds an aircraft's fuel tanks, sums their fuel, ballast and capacity, and fills them through a
 * fuel strategy created in the constructor, which accepts only the Sequential type. The set
 * methods first empty the matching content and then hand the whole amount to the strategy. AddFuel
 * hands an amount over on top of what the tanks already hold. Changes run inside operation
 * transactions opened on the list.
 */
using SelnoTix.Domain.Aircraft.Entity.Autoload.Fuel;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utilities.ASDesignPatterns.TransactionControl;
using System.Linq;

namespace SelnoTix.Domain.Aircraft
{
    /// <summary>
    /// Implementation of the <see cref="IEFuelTankList"/> interface.
    /// </summary>
    public class EFuelTankList : EStructuralItemList<EFuelTank> , IEFuelTankList
    {
        
        /// <summary>
        /// Created only by the two-argument constructor; AddFuel, SetFuel and SetBallastFuel call
        /// into it.
        /// </summary>
        private IEFuelAutoLoadStrategy fuelStrategy;
        
        /// <summary>
        /// Creates a new empty instance.
        /// </summary>
        public EFuelTankList()
        {
            
        }

        /// <summary>
        /// Constructs a new instance, with the specified fuelstrategy.
        /// </summary>
        public EFuelTankList(IEAircraftState acState, FuelStrategyType fuelStrategy)
        {
            if(fuelStrategy == FuelStrategyType.Sequential)
            {
                this.fuelStrategy = new ESequentialFuelStrategy(acState, this);
            }
            else
            {
                throw new ASAircraftException();
            }
        }

       
        #region Utitly Methods

        /// <summary>
        /// Returns a fueltank object with the specified name. Null, if no fueltank with the name is present in 
        /// the list.
        /// </summary>
        public EFuelTank GetFuelTankByName(string name)
        {
            // Names are compared with ==, so the match is exact and case-sensitive, and the first
            // match wins.
            return this.Where(f => f.Name == name).FirstOrDefault();
        }

        public ASMass TotalFuelWeight()
        {
            ASMass retVal = ASMass.Create();

            foreach (EFuelTank ft in this)
            {
                // The total includes ballast as well as fuel; TotalBallastWeight gives the ballast
                // part alone.
                retVal = retVal + ft.CurrentFuelAmount;
                retVal = retVal + ft.CurrentBallastAmount;
            }
            return retVal;
        }

        public ASMass TotalBallastWeight()
        {
            ASMass retVal = ASMass.Create();

            foreach (EFuelTank ft in this)
            {
                retVal = retVal + ft.CurrentBallastAmount;
            }
            return retVal;
        }

        public ASMass TotalRemainingCapacity()
        {
            ASMass retVal = ASMass.Create();

            foreach (EFuelTank ft in this)
            {
                retVal = retVal + ft.GetRemainingCapacity();
            }

            return retVal;

        }

        public bool UseBallastTank()
        {
            bool retVal = false;

            foreach (EFuelTank ft in this)
            {
                // Becomes true if at least one tank specification is marked as a ballast tank.
                if(ft.FuelTankSpecification.BallastTank)
                    retVal = true;
            }

            return retVal;
        }

        public ASMass TotalFuelCapacity()
        {
            ASMass retVal = ASMass.Create();

            foreach (EFuelTank ft in this)
            {
                // Sums each tank's specified maximum, regardless of what it holds now.
                retVal += ft.FuelTankSpecification.MaxCapacity;
            }

            return retVal;

        }
        #endregion

        public void emptyTanks(TankEmptyType type = TankEmptyType.BothFuelBallast)
        {
            using (ASAutoOperationTransaction transaction = new ASAutoOperationTransaction(this, "Emptieng fuel tanks"))
            {
                foreach (EFuelTank ft in this)
                {
                    // BothFuelBallast clears both amounts; OnlyFuel and OnlyBallast each leave the
                    // other amount in place.
                    if (type == TankEmptyType.BothFuelBallast || type == TankEmptyType.OnlyFuel)
                    {

                        ft.CurrentFuelAmount = ASMass.Create();
                    }
                    if (type == TankEmptyType.BothFuelBallast || type == TankEmptyType.OnlyBallast)
                    {

                        ft.CurrentBallastAmount = ASMass.Create();
                    }
                }
                transaction.Commit();
            }
        }

        public bool AddFuel(ASMass weightToAdd)
        {
            using (new ASAutoOperationTransaction(this, "Add Fuel"))
            {
                // Nothing is emptied first, so the strategy adds on top of the current fuel, and
                // its result is returned.
                return this.fuelStrategy.TryAddFuel(weightToAdd);
            }                
        }

        public void SetFuel(ASMass actualFuel)
        {
            using (ASAutoOperationTransaction transaction = new ASAutoOperationTransaction(this, "Setting Fuel"))
            {
                // Emptying fuel before adding makes the amount a replacement. With tanks holding
                // 3000 kg, SetFuel of 5000 kg gives the strategy 5000 kg to place into emptied
                // tanks rather than on top of the 3000. Ballast is kept.
                emptyTanks(TankEmptyType.OnlyFuel);

                this.fuelStrategy.TryAddFuel(actualFuel);
                transaction.Commit();
            }
        }

        public void SetBallastFuel(ASMass ballastFuel)
        {
            using (ASAutoOperationTransaction transaction = new ASAutoOperationTransaction(this, "Setting Fuel"))
            {
                // Existing ballast is cleared first, like SetFuel does for fuel.
                emptyTanks(TankEmptyType.OnlyBallast);
                this.fuelStrategy.TryAddBallastFuel(ballastFuel);
                transaction.Commit();
            }
        }
    }
}
