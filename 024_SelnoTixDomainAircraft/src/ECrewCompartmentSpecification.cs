/*
 * Specifications for crew compartments: a base specification with a weight and a set of crew
 * roles, a default-weight variant and a catering variant derived from it. Each class's
 * GetSetupObject builds a compartment object from the specification, so the subclass chosen
 * decides which compartment type comes out. Both base constructors run Initialize, so Weight
 * starts at zero kilograms and CrewRoles starts as an empty set.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.ASMass;
using System.Collections.Generic;

namespace SelnoTix.Domain.Aircraft
{
    public class ECrewCompartmentSpecification : ECompartmentSpecification, IECrewCompartmentSpecification
    {
        #region Fields

        /// <summary>
        /// Because this is a set, adding a role the set already holds by its equality keeps a
        /// single entry.
        /// </summary>
        private ISet<IECrewRole> crewRoles;
        private ASMass weight;
        #endregion

        #region Properties
        public ASMass Weight
        {
            get
            {
                return weight;
            }
            set
            {
                weight = value;
            }
        }

        public ISet<IECrewRole> CrewRoles
        {
            get
            {
                return crewRoles;
            }
            set
            {
                // AddCrewRole adds to whatever set is stored here, so assigning null makes later
                // AddCrewRole calls throw.
                crewRoles = value;
            }
        }

        #endregion

        #region Constructor

        public ECrewCompartmentSpecification() : base(ASGenericMeasurement.CreateWithNoUnit(0))
        {
            Initialize();
        }

        private void Initialize()
        {
            weight = ASMass.Create<Kilogram>(0);
            crewRoles = new HashSet<IECrewRole>();
        }

        /// <summary>
        /// Consatruct CrewCompartment
        /// </summary>
        public ECrewCompartmentSpecification(Measurement<IUnit> station) : base(station)
        {
            Initialize();
        }

        #endregion

        #region MethodsMethods

        public override EStructuralItem GetSetupObject()
        {
            return new ECrewCompartment(this);
        }

        public void AddCrewRole(IECrewRole crewRole)
        {
            // A duplicate role is ignored by the set, not rejected with an error.
            crewRoles.Add(crewRole);
        }

        #endregion
    }


    /// <summary>
    /// Changes only which compartment object GetSetupObject builds. Weight and roles come from the
    /// base specification.
    /// </summary>
    public class EDefaultWeightCrewCompartmentSpecification : ECrewCompartmentSpecification
    {
        #region Constructor

        public EDefaultWeightCrewCompartmentSpecification(Measurement<IUnit> station) : base(station)
        {
        }
        #endregion

        #region Methods
        public override EStructuralItem GetSetupObject()
        {
            return new EDefaultWeightCrewCompartment(this);
        }
        #endregion
    }

    /// <summary>
    /// Adds no members. It inherits GetSetupObject, so it also builds an
    /// EDefaultWeightCrewCompartment.
    /// </summary>
    public class ECateringCrewCompartmentSpecification : EDefaultWeightCrewCompartmentSpecification
    {
        public ECateringCrewCompartmentSpecification(Measurement<IUnit> station) : base(station)
        {
        }
    }
}
