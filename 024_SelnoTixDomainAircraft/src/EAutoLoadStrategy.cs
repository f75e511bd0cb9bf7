/*
 * Serves as the base for automatic loading strategies over a typed compartment list, holding the
 * aircraft state and the compartment list that subclasses work on. Each subclass names itself
 * through StrategyName, which ToString returns. ChangePaxLoadType switches passenger compartments
 * between adult and standard load. It does so only when at least one passenger compartment
 * currently holds the other kind, and only when the list is a passenger compartment list.
 */
using System.Linq;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.Aircraft
{
    public abstract class EAutoLoadStrategy<T> where T : ECompartment
    {
        protected IEAircraftState AircraftState;

        protected EStructuralItemList<T> compartmentList;

        public EAutoLoadStrategy(IEAircraftState acState, EStructuralItemList<T> compartmentList)
        {
            this.AircraftState = acState;
            this.compartmentList = compartmentList;
        }

        public abstract string StrategyName { get; }
        public override string ToString()
        {
            return StrategyName;
        }

        /// <summary>
        /// Default leaves loads unchanged, Adult converts when any standard load exists, and every
        /// other type converts to standard when any adult load exists.
        /// </summary>
        protected void ChangePaxLoadType(PaxTypes newType)
        {
            switch (newType)
            {
                case PaxTypes.Default:
                    break;
                case PaxTypes.Adult:
                    if (this.compartmentList.Where((c) => c is EPaxCompartment && (c as EPaxCompartment).PaxLoad is EStandardPaxLoad).Count() > 0)
                    {
                        this.ChangeAllPaxLoadTypesToAdult();
                    }
                    break;
                default:
                    if (this.compartmentList.Where((c) => c is EPaxCompartment && (c as EPaxCompartment).PaxLoad is EAdultPaxLoad).Count() > 0)
                    {
                        this.ChangeAllPaxLoadTypesToStandard();
                    }
                    break;
            }
        }

        private void ChangeAllPaxLoadTypesToStandard()
        {
            // The type pattern makes this do nothing for compartment lists of other types.
            if (compartmentList is EPaxCompartmentList paxCompartmentList) paxCompartmentList.ChangePaxCompartmentsToStandardLoad(true);
        }

        private void ChangeAllPaxLoadTypesToAdult()
        {
            if (compartmentList is EPaxCompartmentList paxCompartmentList) paxCompartmentList.ChangePaxCompartmentsToAdultLoad(true);
        }
    }
}
