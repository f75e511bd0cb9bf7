/*
 * Base for structure compartment specifications: forwards the station to
 * EStructuralItemSpecification and adds a settable integer Priority.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASUnits;

namespace SelnoTix.Domain.Aircraft
{
    public abstract class ECompartmentSpecification : EStructuralItemSpecification
    {
        public ECompartmentSpecification(Measurement<IUnit> station) : base(station) { }

        public int Priority { get; set; }
    }

}
