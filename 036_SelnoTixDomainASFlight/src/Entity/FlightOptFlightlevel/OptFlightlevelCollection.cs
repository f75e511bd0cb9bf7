/*
 * Keeps calculated flight-level entries ordered by flight level and picks entries from them. It
 * can return the lowest level, the cheapest entry, or the cheapest valid entry within an optional
 * level range. It can also fill each entry's cost difference from the cheapest one.
 */
using System.Collections.Generic;
using System.Linq;

namespace SelnoTix.Domain.ASFlight.Entity.FlightOptFlightlevel
{
    /// <summary>
	/// Holds calculated Optimum Flightlevel values
	/// </summary>
	public class OptFlightlevelCollection
	{
        /// <summary>
        /// The SortedList keeps keys ascending, so Values[0] is the lowest level, and ties in cost
        /// resolve to the lower level.
        /// </summary>
        private SortedList<int, OptFlightlevel> optFlightlevels;

        public OptFlightlevelCollection()
        {
            optFlightlevels = new SortedList<int, OptFlightlevel>();
        }

        public void Add(OptFlightlevel optFlightlevel)
        {
            // Duplicate levels and levels of zero or below are dropped silently; the first entry
            // added for a level is kept.
            if (!optFlightlevels.ContainsKey(optFlightlevel.FlightLevel) && (optFlightlevel.FlightLevel > 0))
            {
                optFlightlevels.Add(optFlightlevel.FlightLevel, optFlightlevel);
            }
        }

        public OptFlightlevel GetLowestFlightlevelEntry()
	    {
            OptFlightlevel entry = null;

            if (optFlightlevels != null)
            {
                if (optFlightlevels.Count > 0)
                {
                    // An empty collection returns null.
                    entry = optFlightlevels.Values[0];
                }
            }
			
			return entry;
		}

        /// <summary>
		///  This method will select the Lowest Cost calculated FL. This includes invalid flightlevels
		///   (those without a valid profile).  
		/// </summary>
		public OptFlightlevel GetLowestCostEntry()
		{
		    OptFlightlevel returnValue = null;
		    // -1 marks "nothing found yet"; only positive costs can replace it.
		    double lowestvalue = -1;

            foreach (OptFlightlevel fl in optFlightlevels.Values)
		    {
		        if (fl.CostValue > 0)
		        {
		            if ((lowestvalue == -1) || (fl.CostValue < lowestvalue))
		            {
		                returnValue = fl;
		                lowestvalue = fl.CostValue;
		            }
		        }
		    }
            return returnValue;
        }

        /// <summary>
        /// Returns the entry for that level, or null; IsValid is not consulted.
        /// </summary>
        public OptFlightlevel GetSpecificFlightLevelIfValid(int expectedFlightLevel)
        {
            return optFlightlevels.Values.FirstOrDefault(x => x.FlightLevel == expectedFlightLevel);
        }

        /// <summary>
        ///  This method will select the Lowest Cost calculated FL that has a valid profile.
        /// </summary>
        public OptFlightlevel GetValidLowestCostEntry(int minimumFlightLevel = -2, int maximumFlightLevel = -2)
        {
            OptFlightlevel returnValue = null;
            double lowestvalue = -1;

            foreach (OptFlightlevel fl in optFlightlevels.Values)
            {
                // Both limits at -2 means no range. Otherwise both must be zero or more: min 250
                // with max 370 admits 250 to 370, and max 0 means no upper limit. Any other pair
                // admits nothing.
                if (((maximumFlightLevel == -2) && (minimumFlightLevel == -2)) || ((maximumFlightLevel > -1) && (minimumFlightLevel > -1) && (fl.FlightLevel >= minimumFlightLevel) && ((maximumFlightLevel == 0) || (fl.FlightLevel <= maximumFlightLevel))))
                {
                    if (fl.IsValid && fl.CostValue > 0)
                    {
                        if ((lowestvalue == -1) || (fl.CostValue < lowestvalue))
                        {
                            returnValue = fl;
                            lowestvalue = fl.CostValue;
                        }
                    }
                }
            }
            return returnValue;
        }

        /// <summary>
        /// This is the backing list itself, not a copy, so entries added through it skip Add's
        /// checks.
        /// </summary>
        public SortedList<int, OptFlightlevel> AllItems
        {
            get
            {
                return this.optFlightlevels;
            }
        }

        public void SetDifferentialCostProperty()
        {
            if (optFlightlevels.Count > 0)
            {
                // The reference entry may be one with IsValid false.
                OptFlightlevel lowestCostFlightlevel = GetLowestCostEntry();

                foreach (OptFlightlevel optFL in optFlightlevels.Values)
                {
                    if ((lowestCostFlightlevel != null) && (optFL.CostValue > 0))
                    {
                        // For a cheapest cost of 1000, an entry costing 1200 gets 200. Entries
                        // with cost of zero or less keep their old value.
                        optFL.DifferentialCost = optFL.CostValue - lowestCostFlightlevel.CostValue;
                    }
                }
            }
        }
    }
}
