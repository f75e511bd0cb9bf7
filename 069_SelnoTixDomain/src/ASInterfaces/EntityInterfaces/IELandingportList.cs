/*
 * Lets callers enumerate landing ports and pull out the helipads, the runways and the longest
 * runway.
 */
using SelnoTix.Utility.ASUnits.Length;
using System.Collections.Generic;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IELandingportList
    {
        IEnumerator<IELandingPort> GetEnumerator();

        ICollection<IEHelipad> GetHelipads();
        
        /// <summary>
        /// The longest runway length is offered both as a property and as a method.
        /// </summary>
        ASLength LengthOfLongestRunway { get; }
        ASLength GetLengthOfLongestRunway();

        IERunway GetLongestRunway();

        ICollection<IERunway> GetRunways();
    }
}
