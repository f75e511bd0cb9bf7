/*
 * Describes a passenger compartment by its station and seat count. Only the overload that takes
 * the parent pax compartment list can build an EPaxCompartment. The parameterless override that
 * the base class requires throws NotSupportedException, so callers must hold the parent list.
 */
using SelnoTix.Utility.ASUnits;

namespace SelnoTix.Domain.Aircraft
{
    public class EPaxCompartmentSpecification : ECompartmentSpecification
    {
        #region Fields

        private int numberOfSeats;
        #endregion

        #region Properties
        public int NumberOfSeats
        {
            get
            {
                return numberOfSeats;
            }
            set
            {
                numberOfSeats = value;
            }
        }

        #endregion

        #region Constructor
        public EPaxCompartmentSpecification(Measurement<IUnit> station) : base(station)
        {
        }

        /// <summary>
        /// The parameterless constructor places the compartment at a unitless station value of 0.
        /// </summary>
        public EPaxCompartmentSpecification() : base(ASGenericMeasurement.CreateWithNoUnit(0))
        {
        }
        #endregion

        #region Methods
        /// <summary>
        /// Passes both this specification and the parent list to the new EPaxCompartment.
        /// </summary>
        public EStructuralItem GetSetupObject(ASInterfaces.EntityInterfaces.IEPaxCompartmentList parent)
        {
            return new EPaxCompartment(this, parent);
        }

        public override EStructuralItem GetSetupObject()
        {
            // The method onyl exists to implement the base class, the parent describing the paxlist is needed to run
            // GetSetupObject(parent)
            throw new System.NotSupportedException();
        }
        #endregion
    }
}
