using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Domain.Aircraft
{
    /// <summary>
    /// Base class for defining a Aircraft compartment like Fuel Tank or Cargo 
    /// </summary>
    public abstract class ECompartment : EStructuralItem
    {
        /// <summary>
        /// Creates a compartment constrained by the given specification
        /// </summary>
		public ECompartment(ECompartmentSpecification spec) : base(spec)
		{
		}

		/// <summary>
		/// This leaves the specification null, so members that read Specification get null.
		/// </summary>
		public ECompartment() : base()
		{
		}
        #region Implementation of CompartmentBase Members

        /// <summary>
        /// Calculates the current weight of compartment
        /// </summary>
        /// <returns></returns>
        public abstract override ASMass calculateWeight();
        /// <summary>
        /// Checks whether any free space available in the compartment
        /// </summary>
        public abstract bool HasFreeSpace
        { get; }
        #endregion
    }
}
