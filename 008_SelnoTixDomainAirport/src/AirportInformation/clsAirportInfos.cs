using System.Collections;

namespace SelnoTix.Domain.Airport.AirportInformation
{
    /// <summary>
    /// List of airports.
    /// </summary>
    public class clsAirportInfos : CollectionBase
    {
        /// <summary>
        /// Adds an airport to this list.
        /// </summary>
        /// <param name="item">Airport to add.</param>
        public void Add(clsAirportInfo item)
        {
            List.Add(item);
        }

        /// <summary>
        /// Airport based on the indexing.
        /// </summary>
        /// <param name="index">Index of the airport to be returned.</param>
        /// <returns>Airport at the index queried.</returns>
        public virtual clsAirportInfo this[int index]
        {
            get { return (clsAirportInfo)List[index]; }
            set { List[index] = value; }
        }
        /// <summary>
        /// Get an airport based on this ICAO.
        /// </summary>
        /// <param name="ICAO">ICAO of the airport to search/returns.</param>
        /// <returns>Airport if it exists else returns null.</returns>
        public clsAirportInfo GetAirport(string ICAO)
        {
            // Linear scan with an exact, case-sensitive ICAO compare. Returns the first match, or
            // null if there is none.
            clsAirportInfo result = null;

            foreach (clsAirportInfo item in List)
            {
                if (item.ICAO == ICAO)
                {
                    result = item;
                    break;
                }
            }

            return result;
        }
        /// <summary>
        /// Set an existing airport or adds an airport to the list.
        /// </summary>
        /// <param name="item">The airport to be added or to set existing.</param>
        public void SetAirport(clsAirportInfo item)
        {
            // On a match, only Remarks and Details are replaced; the other fields of the stored
            // entry keep their values. item.Details must be non-null in that case.
            bool result = false;

            foreach (clsAirportInfo info in List)
            {
                // Modify the airport
                if (info.ICAO == item.ICAO)
                {
                    info.Remarks = item.Remarks;
                    // Cloned so that later edits to the caller's Details do not reach the stored
                    // entry.
                    info.Details = item.Details.Clone();
                    result = true;
                    break;
                }
            }

            if (result == false)
            {
                // With no match, the passed object itself is stored, not a copy.
                Add(item);
            }
        }
    }
}
