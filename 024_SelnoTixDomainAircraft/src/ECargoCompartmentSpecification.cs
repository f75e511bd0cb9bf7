/*
 * Describes a cargo compartment by its station and the maximum cargo weight it takes.
 * GetSetupObject turns the specification into a new ECargoCompartment built from it.
 */
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Domain.Aircraft
{

    public class ECargoCompartmentSpecification : ECompartmentSpecification
    {
        #region Fields
        private ASMass maxWeight;
        #endregion

        #region Properties
        public ECargoCompartmentSpecification(Measurement<IUnit> station) : base(station)
        {
        }

        /// <summary>
        /// The parameterless constructor places the compartment at a unitless station value of 0.
        /// </summary>
        public ECargoCompartmentSpecification() : base(ASGenericMeasurement.CreateWithNoUnit(0))
        {
        }

        /// <summary>
        /// No default is set, so this stays null until assigned.
        /// </summary>
        public ASMass MaxCargoWeight
        {
            get
            {
                return maxWeight;
            }
            set
            {
                maxWeight = value;
            }
        }
        #endregion

        #region Methods
        public override EStructuralItem GetSetupObject()
        {
            return new ECargoCompartment(this);
        }
        #endregion
    }
}
