/*
 * Fills fuel tanks in priority order: the lowest-priority tank with space takes as much as fits,
 * then the next, until the request is placed. Ballast already held in ballast tanks counts toward
 * the fuel request. Ballast itself is written straight into ballast tanks in list order.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Domain.Aircraft.Entity.Autoload.Fuel
{
    public class ESequentialFuelStrategy : ESequentialAutoLoadStrategy<EFuelTank>, IEFuelAutoLoadStrategy
    {
        #region Construction/Destruction

        public ESequentialFuelStrategy(IEAircraftState acState, EStructuralItemList<EFuelTank> fuelTanks) : base(acState, fuelTanks)
        {
        }
        #endregion

        #region public

        public bool TryAddFuel(ASMass fuelToAdd)
        {

            ASMass weighToAdd = fuelToAdd;
            // Example: a request of 5000 with 800 already held as ballast leaves 4200 to place; if
            // ballast exceeds the request, nothing is left to place and the method returns true at
            // once.
            foreach (var tank in this.compartmentList)
            {
                if (tank.FuelTankSpecification.BallastTank)
                {
                    weighToAdd -= tank.CurrentBallastAmount;
                }
            }

            while (weighToAdd > ASMass.Create())
            {
                EFuelTank tankToFill = ChooseCompartment();


                if (tankToFill == null)
                {
                    // Returns false as soon as no tank has space; fuel already placed stays in the
                    // tanks.
                    return false;
                }

                else if (tankToFill.GetRemainingCapacity() < weighToAdd)
                {
                    ASMass added = tankToFill.GetRemainingCapacity();
                    tankToFill.CurrentFuelAmount += added;
                    weighToAdd -= added;
                }
                else
                {
                    tankToFill.CurrentFuelAmount += weighToAdd;
                    weighToAdd = ASMass.Create();
                }
            }
            return true;
        }

        public bool TryAddBallastFuel(ASMass ballastToAdd)
        {
            // A null request returns false and changes nothing.
            if (ballastToAdd != null)
            {

                ASMass weighToAdd = ballastToAdd;
                foreach (var tank in this.compartmentList)
                {
                    if (tank.FuelTankSpecification.BallastTank)
                    {
                        if (tank.GetRemainingCapacity() < weighToAdd)
                        {
                            // Ballast amounts are overwritten, not added to; the rest carries over
                            // to the next ballast tank, and false is returned if the ballast tanks
                            // run out first.
                            tank.CurrentBallastAmount = tank.GetRemainingCapacity();
                            weighToAdd -= tank.CurrentBallastAmount;
                        }
                        else
                        {
                            tank.CurrentBallastAmount = weighToAdd;
                            return true;
                        }
                    }
                }
            }
            return false;
        }

        public override string StrategyName => "Sequntial Fuel Strategy";
   
        #endregion

    }
}
