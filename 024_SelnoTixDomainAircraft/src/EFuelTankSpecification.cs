/*
 * Describes one fuel tank as a compartment specification: its maximum mass, burn priority and
 * ballast flag. Each property setter wraps its write in an ASPropertyAutoTransaction that names
 * the property. IsAllowedAmmount checks a requested mass against the stored capacity, and
 * GetSetupObject builds an EFuelTank from the specification.
 */
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utilities.ASDesignPatterns.TransactionControl;

namespace SelnoTix.Domain.Aircraft
{

    /// <summary>
    /// Class for defining specifications of a Fueltank
    /// </summary>
    public class EFuelTankSpecification : ECompartmentSpecification
    {
        private int burnPriority;
        private SelnoTix.Utility.ASUnits.ASMass.ASMass maxCapacity;
        private bool ballastTank;
        #region Construction

        public EFuelTankSpecification(SelnoTix.Utility.ASUnits.Measurement<SelnoTix.Utility.ASUnits.IUnit> station) : base(station)
        {
        }

        /// <summary>
        /// With no station given, the base gets a unitless measurement of 0.
        /// </summary>
        public EFuelTankSpecification() : base(SelnoTix.Utility.ASUnits.ASGenericMeasurement.CreateWithNoUnit(0)) { }

        #endregion Construction

        #region Properties
        public SelnoTix.Utility.ASUnits.ASMass.ASMass MaxCapacity
        {
            get { return maxCapacity; }
            set
            {
                // The transaction is opened with this property's name, the field is assigned, and
                // then Commit is called before the using block disposes the transaction.
                using(ASPropertyAutoTransaction transaction = ASPropertyAutoTransaction.BeginTransaction(this, new string[] { "MaxCapacity" }))
                {
                    maxCapacity = value;
                    transaction.Commit();
                }
            }
        }
        #endregion Properties

        #region Members

        /// <summary>
        /// Method for getting the allowed ammount of fuel relative to max capacity
        /// </summary>
        /// <param name="value">desired ammount of fuel</param>
        /// <returns>boolean true which corresponds to allowance of fuel size insertion</returns>
        public bool  IsAllowedAmmount(SelnoTix.Utility.ASUnits.ASMass.ASMass value)
        {

            // Uses ASMass's > operator, so an amount equal to the capacity is allowed. For
            // example, with a capacity of 1000, a request of 1000 returns true and 1000.5 returns
            // false.
            if ( value > maxCapacity )
            {
                return false;
            }
                return true;
        }

        /// <summary>
        /// Passes this specification to the new EFuelTank, so the tank is built from these
        /// settings.
        /// </summary>
        public override EStructuralItem GetSetupObject()
        {
            return new EFuelTank(this);
        }

        public int BurnPriority
        {
            get { return burnPriority; }
            set
            {
                // The transaction names "BurnPriority", and the field is assigned inside its using
                // block.
                using (ASPropertyAutoTransaction.BeginTransaction(this, new string[] { "BurnPriority" }))
                {
                burnPriority = value;
                }
            }
        }

        public bool BallastTank
        {
            get { return ballastTank; }
            set
            {
                // The transaction names "BallastTank", and the field is assigned inside its using
                // block.
                using (ASPropertyAutoTransaction.BeginTransaction(this, new string[] { "BallastTank" }))
                {
                    ballastTank = value;
                }
            }
        }
        #endregion Members
    }
}
