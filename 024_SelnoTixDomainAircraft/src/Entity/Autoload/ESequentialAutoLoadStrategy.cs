/*
 * Returns the free compartment with the lowest priority number, or, when requireFreeSpace is
 * false, the lowest-priority compartment whatever its space; returns null if none qualifies.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using System.Linq;


namespace SelnoTix.Domain.Aircraft.Entity.Autoload
{
    public abstract class ESequentialAutoLoadStrategy<T> : EAutoLoadStrategy<T> where T : ECompartment
    {
        protected ESequentialAutoLoadStrategy(IEAircraftState acState, EStructuralItemList<T> compartments) : base(acState, compartments)
        {
        }

        protected T ChooseCompartment(bool requireFreeSpace = true)
        {
            return compartmentList.Where(c => c.HasFreeSpace || !requireFreeSpace).OrderBy(c => (c.Specification as ECompartmentSpecification).Priority).FirstOrDefault();           
        }
    }
}
