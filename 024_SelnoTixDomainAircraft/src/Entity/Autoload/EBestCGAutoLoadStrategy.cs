/*
 * Picks a compartment for an incoming mass so that the centre of gravity moves toward the
 * envelope's best CG at the resulting weight. Inside a tolerance band it takes the free
 * compartment whose station is nearest the best CG. Outside the band it takes the free compartment
 * at the end that pulls the CG back. With no best CG it falls back to priority order.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.Aircraft;
using SelnoTix.Utility.ASUnits.ASMass;
using System;
using System.Linq;

namespace SelnoTix.Domain.Aircraft.Entity.Autoload
{
    public abstract class EBestCGAutoLoadStrategy<T> : EAutoLoadStrategy<T> where T : ECompartment

    {
        /// <summary>
        /// Fraction of the envelope width used as the half-width of the acceptable band around the
        /// best CG.
        /// </summary>
        private static double CG_TOLERANCE_FRACTION = 0.1;
        public EBestCGAutoLoadStrategy(IEAircraftState state, EStructuralItemList<T> compartments ) : base(state, compartments)
        {
        }

        protected T ChooseCompartment(ASMass weightToAdd)
        {
            double   cG = AircraftState.CalculateCenterOfGravity().BaseValue;

            double  acBaseWeight = AircraftState.CurrentConfiguration.DryArm.BaseValue;
            // Best CG and envelope width are looked up at the weight after the addition, while cG
            // is the value before it.
            ASMass currentWeight = AircraftState.CalculateTotalWeight() + weightToAdd;

            // The aircraft type must be an EAircraftType, or the cast throws InvalidCastException.
            IEAircraftEnvelope envelope = ((EAircraftType)AircraftState.Aircraft.Type).Envelope;

            double bestCG = envelope.GetBestCG(currentWeight);
            if (!double.IsNaN(bestCG))
            {
                // Example: an envelope 20 units wide gives a tolerance of 2, so with a best CG of
                // 25, any CG from 23 to 27 is accepted.
                double tolerance = envelope.GetEnvelopeWidth(currentWeight) * CG_TOLERANCE_FRACTION;
                double acceptableMinCG = bestCG - tolerance;
                double acceptableMaxCG = bestCG + tolerance;

                if (cG >= acceptableMinCG && cG <= acceptableMaxCG)
                {
                    return compartmentList
                        .Where(c => c.HasFreeSpace)
                        .OrderBy(c => Math.Abs(c.Specification.Station.BaseValue - bestCG))
                        .FirstOrDefault();
                }

                // If outside tolerance, try adding to the better side
                var freeSortedCompartments = compartmentList
                    .Where(c => c.HasFreeSpace)
                    .OrderBy(c => c.Specification.Station.BaseValue)
                    .ToList();

                // If the CG is below the best CG, this returns the free compartment with the
                // highest station, otherwise the one with the lowest; it returns null when nothing
                // is free.
                if (cG < bestCG)
                {
                   
                    //pick compartment with highers station
                    return freeSortedCompartments.AsEnumerable()
                                                 .Reverse()
                                                 .FirstOrDefault(); // Try from the back
                }
                // Try from the front 
                return freeSortedCompartments.FirstOrDefault();
            }

            // If no valid bestCG exists, fallback to priority-based selection
            // fallback to priority order. order by lowest nr first.
            return compartmentList.Where(c => c.HasFreeSpace)
                                  .OrderBy(c =>((ECompartmentSpecification)(c.Specification)).Priority )
                                  .FirstOrDefault();
        }

        public override string StrategyName => "Best CG Strategy";
    }
}
