using SelnoTix.Domain.Aircraft.Entity;
using SelnoTix.Domain.Aircraft.Ressources;
using SelnoTix.Utilities.ASDesignPatterns.TransactionControl;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASUnits.ASMass;
using System;
using YAXLib;

namespace SelnoTix.Domain.Aircraft
{
    /// <summary>
    /// Defines the fuel capacity and allowed amount of fuel that may be loaded
    /// to an aircraft . The maximum value still depends on the specification
    /// <see cref="EFuelTankSpecification"/>
    /// </summary>
    /// 
    public class EFuelTank : ECompartment
    {
        #region Constructors

  
        /// <summary>
        ///  Creates a new instance of <see cref="EFuelTank"/>
        /// </summary>
        /// <param name="spec">This parameter which defines the <see cref="EFuelTankSpecification"/> that it is derived constrained by</param>
        public EFuelTank(EFuelTankSpecification spec) : base(spec)
        {
            // A new tank holds no fuel and no ballast.
            currentFuelAmount = ASMass.Create<Kilogram>(0);
            currentBallastAmount = ASMass.Create<Kilogram>(0);
        }
        #endregion

        #region Local Members
        /// <summary>
        /// Contains the current fuel amount on a given <see cref="EFuelTank"/> 
        /// </summary>
        private ASMass currentFuelAmount;
        /// <summary>
        /// Contains the current ballast amount on a given <see cref="EFuelTank"/> 
        /// </summary> 
        private ASMass currentBallastAmount;
        private string m_Name;

        #endregion

        #region Properties
        /// <summary>
        /// Idintifieris for the <see cref="EFuelTank"/>, typically
        /// left, middle,center ,right etc
        /// </summary>
        public string Name
        {
            get
            {

                return m_Name;
            }
            set
            {
                // Unlike the amount setters, this opens a transaction even when the name is
                // unchanged.
                using (var Tx = ASPropertyAutoTransaction.BeginTransaction(this, new string[] { "Name" }))
                {
                    m_Name = value;
                    Tx.Commit();
                }
            }
        }

        /// <summary>
        /// Current <see cref="ASMass"/> fuel which is desired for the amount allowed by <see cref="EFuelTankSpecification"/>
        /// </summary>
        public ASMass CurrentFuelAmount
        {
            get
            {

                return currentFuelAmount;
            }
            set
            {
                if (currentFuelAmount != value)
                {
                    // The limit applies to fuel plus ballast together, so the fuel allowed depends
                    // on the ballast already in the tank.
                    if (FuelTankSpecification.IsAllowedAmmount(value + CurrentBallastAmount))
                    {
                        using (var Tx = ASPropertyAutoTransaction.BeginTransaction(this, new string[] { "CurrentFuelAmount" }))
                        {
                            currentFuelAmount = value;
                            Tx.Commit();
                        }
                    }
                    else
                    {
                        string error = String.Format(StringRessource.ERR_EXCEEDED_ALLOWED_FUEL_BALLAST_AMOUNT, CurrentFuelAmount, value,"Fuel");
                        throw new ASAircraftConstraintException(SeverityLevel.Critical, error, new ArgumentOutOfRangeException(), this);
                    }
                }
            }
        }

        /// <summary>
        /// Currnet ASmass ballst value
        /// </summary>
        public ASMass CurrentBallastAmount
        {
            get
            {

                return currentBallastAmount;
            }
            set
            {
                if (currentBallastAmount != value)
                {
                    if (FuelTankSpecification.IsAllowedAmmount(value + CurrentFuelAmount))
                    {
                        using (var Tx = ASPropertyAutoTransaction.BeginTransaction(this, new string[] { "CurrentBallastAmount" }))
                        {
                            currentBallastAmount = value;
                            Tx.Commit();
                        }
                    }
                    else
                    {
                        string error = String.Format(StringRessource.ERR_EXCEEDED_ALLOWED_FUEL_BALLAST_AMOUNT, CurrentBallastAmount, value,"Ballast");

                        throw new ASAircraftConstraintException(SeverityLevel.Critical, error, new ArgumentOutOfRangeException(), this);
                    }
                }
            }
        }

        /// <summary>
        /// Determines whether this instance is ballast tank.
        /// This value may be fetched from the specification.
        /// </summary>
        public bool IsBallastTank
        {
            get
            {
                // The "as" cast gives false when there is no specification or it is of another
                // type, instead of throwing.
                return (Specification as EFuelTankSpecification)?.BallastTank ?? false;
            }
        }

        /// <summary>
        /// Gets the fuel tank specification constraining this instance.
        /// </summary>
        public EFuelTankSpecification FuelTankSpecification
        {
            get
            {
                // This is a direct cast: it throws InvalidCastException if the specification is
                // another type, and gives null if there is none.
                return (EFuelTankSpecification)this.Specification;
            }
        }

        #endregion

        #region Methods
        /// <summary>
        /// Returns the calculated weight of both fuel and ballast
        /// </summary>
        /// <returns></returns>
        public override ASMass calculateWeight()
        {
            return this.CurrentFuelAmount + CurrentBallastAmount;
        }

        /// <summary>
        /// Return the remaining free capacity in the fuel tank. Normal
		/// fuel and ballast is accounted for.
        /// </summary>
        /// <returns></returns>
        public ASMass GetRemainingCapacity()
        {
            // With MaxCapacity 5000, fuel 3000 and ballast 500, this returns 1500.
            return FuelTankSpecification.MaxCapacity - CurrentFuelAmount - CurrentBallastAmount;
        }
        #endregion

        #region Implementation for ECompartment Members
        /// <summary>
        /// Attach handlers when EStructuralItem changes
        /// </summary>
        protected override void OnSubjectChanged()
        {

        }
        /// <summary>
        /// Indicates whether there is free space available. Is used to indicate emptyness
        /// in the fuel tanks.
        /// </summary>
        public override bool HasFreeSpace
        {
            get
            {
                return GetRemainingCapacity() == ASMass.Create() ? false : true;
            }
        }
        #endregion


        #region IFuelTank members
        /// <summary>
        /// Fill the fuel tank with the given amount of fuel or ballast 
        /// </summary>
        /// <param name="fuel">Amount of fuel to be added to the fuel tank </param>
        /// <param name="specTank">Tank providing the ballast amount to load</param>
        /// <returns> Any fuel left that was not possible to fill up.</returns>
        public ASMass Fill(ASMass fuel, EFuelTank specTank)
        {
            // Without a source tank nothing is loaded and zero is reported as left over, whatever
            // fuel was passed.
            if(specTank == null)
            {
                return ASMass.Zero;
            }

            ASMass fuelLeft = fuel;

            // In a ballast tank, ballast is copied from specTank first and deducted from the
            // amount to place. Fuel only goes into the capacity that remains.
            if (this.FuelTankSpecification.BallastTank) //Ballasttank
            {
                //Filling ballast tank goes here 
                
             
                this.CurrentBallastAmount = specTank.CurrentBallastAmount;
                fuelLeft -= this.CurrentBallastAmount;
                //Check if ballast completely satisfied. In that case no more fuel added
                if (this.GetRemainingCapacity() <= ASMass.Zero)
                {
                    // The ballast fills the tank, so no fuel is set.
                    return fuelLeft; //Return the ballast left. There should not be any normal fuel added here!
                }
            }

            // The fuel amount is replaced, not added to. For an empty tank of 5000 with 6000 to
            // place, fuel becomes 5000 and 1000 is returned.
            if (fuelLeft > this.GetRemainingCapacity() + this.CurrentFuelAmount)
            {
                this.CurrentFuelAmount = this.GetRemainingCapacity() + this.CurrentFuelAmount;
                // The amount actually stored is deducted, after the setter has accepted it.
                fuelLeft -= this.CurrentFuelAmount;
            }
            else if(fuelLeft <= ASMass.Zero)
			{
				// This also covers the case where ballast used more than the amount passed in,
				// which left fuelLeft negative.
				return ASMass.Zero;
			}
			else
            {
                this.CurrentFuelAmount = fuelLeft;
                fuelLeft = ASMass.Zero;
            }

            return fuelLeft;
        }

        #endregion
    }
}
