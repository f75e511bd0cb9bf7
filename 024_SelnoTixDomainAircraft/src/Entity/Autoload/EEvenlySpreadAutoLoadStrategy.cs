/*
 * Rotates through free compartments in ascending priority, remembering the last priority used so
 * that each call moves on to the next one and wraps around.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using System.Linq;

namespace SelnoTix.Domain.Aircraft.Entity.Autoload
{
    public abstract class EEvenlySpreadAutoLoadStrategy<T> : EAutoLoadStrategy<T> where T : ECompartment
    {
        /// <summary>
        /// Kept across calls; -1 means start again from the lowest priority.
        /// </summary>
        protected int previousPriority = -1;

        protected EEvenlySpreadAutoLoadStrategy( IEAircraftState acState, EStructuralItemList<T> compartments) : base( acState, compartments)
        {
        }

        protected T ChooseCompartment()
        {
            if (compartmentList.Where(c => c.HasFreeSpace).Count() == 0)
            {
                return default(T);
            }

            var comp = compartmentList.Where(c => c.HasFreeSpace && (c.Specification as ECompartmentSpecification).Priority > previousPriority).OrderBy(c => (c.Specification as ECompartmentSpecification).Priority).FirstOrDefault();
            // Example with free priorities 1, 2 and 3: calls return 1, 2, 3, then the reset and
            // the recursive call give 1 again; if 2 is full, they return 1, 3, 1.
            if (comp == null)
            {
                previousPriority = -1;
                return ChooseCompartment();
            }
            else
            {
                 previousPriority = (comp.Specification as ECompartmentSpecification).Priority;
                return comp;
            }
        }
    }

}
