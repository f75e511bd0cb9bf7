/*
 * Holds next-leg data in the FLT format: a list of data lines plus the required minimum and actual
 * fuel at the next leg's destination. It exposes them through the overrides of the abstract
 * next-leg specification.
 */
namespace SelnoTix.Domain.ASFlight.Entity.FlightSpecification
{
    using System.Collections.Generic;

    using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
    using SelnoTix.Utility.ASUnits.ASMass;

    public class EFLTNextLegFlightSpecification : ENextLegFlightSpecification
    {
        private List<string> m_NextLegFLTData;

        private ASMass m_NextLegDestMinReqFuel = SelnoTix.Utility.ASUnits.ASMass.ASMass.Zero;

        private ASMass m_NextLegDestActFuel = SelnoTix.Utility.ASUnits.ASMass.ASMass.Zero;

        /// <summary>
        /// Every argument is optional. A null fuel value is replaced by ASMass.Zero, so both fuel
        /// getters return a mass after construction, but a null list stays null. The property
        /// setters below do no such replacement.
        /// </summary>
        public EFLTNextLegFlightSpecification(
            List<string> mNextLegFltData = null,
            ASMass mNextLegDestMinReqFuel = null,
            ASMass mNextLegDestActFuel = null)
        {
            this.m_NextLegFLTData = mNextLegFltData;
            this.m_NextLegDestMinReqFuel = mNextLegDestMinReqFuel;
            if (this.m_NextLegDestMinReqFuel == null)
            {
                this.m_NextLegDestMinReqFuel = ASMass.Zero;
            }

            this.m_NextLegDestActFuel = mNextLegDestActFuel;
            if (this.m_NextLegDestActFuel == null)
            {
                this.m_NextLegDestActFuel = ASMass.Zero;
            }
        }

        public override ASMass NextLegDestActFuel { get => this.m_NextLegDestActFuel; set => this.m_NextLegDestActFuel = value; }

        public override ASMass NextLegDestMinReqFuel { get => this.m_NextLegDestMinReqFuel; set => this.m_NextLegDestMinReqFuel = value; }

        public override List<string> NextLegData { get => this.m_NextLegFLTData; set => this.m_NextLegFLTData = value; }

        /// <summary>
        /// This format tag is fixed, so consumers of the abstract type can tell FLT next-leg data
        /// apart from other formats.
        /// </summary>
        public override NextLegDataFormat NextLegDataFormat => NextLegDataFormat.FLTNextLegFlight;
    }
}
