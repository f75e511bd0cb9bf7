/*
 * Turns a subclass's raw ECON cost index into one bounded by the aircraft type's cruise profile
 * indexes. Subclasses supply only the formula in FindECONCostIndex; the public
 * CalculateECONCostIndex calls it and then clamps the result between the lowest and highest
 * profile Index.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using System;
using System.Linq;

namespace SelnoTix.Domain.ASFlight.Entity.CostIndex
{	
    public abstract class CostIndexCalculatorBase : IECostIndexCalculator
	{
        private IEAircraft m_Aircraft;

        public CostIndexCalculatorBase(IEAircraft aircraft)
        {
            m_Aircraft = aircraft;
        }

        protected int FindMaximumCI()
        {
             // Expects the aircraft's Type to be an EAircraftType with at least one cruise
             // profile; a null cast result or an empty list throws here.
             return (m_Aircraft.Type as Aircraft.EAircraftType).CruiseProfileList.OrderBy(p => p.Index).Last().Index;            
        }

        protected int FindMinimumCI()
        {
            return (m_Aircraft.Type as Aircraft.EAircraftType).CruiseProfileList.OrderBy(p => p.Index).First().Index;
        }

        public int CalculateECONCostIndex(double fuelPriceCentsPerGallon, double aircraftCostPerHour)
        {
            int costIndex = FindECONCostIndex(fuelPriceCentsPerGallon, aircraftCostPerHour);
            // Example: with profile indexes 0 to 99, a raw value of 150 returns 99, -5 returns 0,
            // and 40 is returned unchanged.
            if (costIndex > FindMaximumCI())
            {
                return FindMaximumCI();
            }
            else if (costIndex < FindMinimumCI())
            {
                return FindMinimumCI();
            }
            return costIndex;
        }

        protected abstract int FindECONCostIndex(double fuelPriceCentsPrGallon, double aircraftCostPerHour);        
    }
}
