using System.Collections;

namespace SelnoTix.Domain.Airport.AirportInformation
{
    /// <summary>
    /// List of runways.
    /// </summary>
    public class clsRunways : CollectionBase
    {
        /// <summary>
        /// Adds a runway to the list.
        /// </summary>
        /// <param name="item">Runway to add.</param>
        public void Add(clsRunway item)
        {
            List.Add(item);
        }
        /// <summary>
        /// Add a runway to the list via constructor.
        /// </summary>
        /// <param name="name">Runway name.</param>
        /// <param name="length">Runway length.</param>
        public void Add(string name, string length)
        {
            // Name and length stay strings; nothing is parsed or validated here.
            List.Add(new clsRunway(name, length));
        }

        /// <summary>
        /// Runway at the index queried.
        /// </summary>
        /// <param name="index">Index of the runway to be returned.</param>
        /// <returns>Runway at the index queried.</returns>
        public virtual clsRunway this[int index]
        {
            // An index outside 0..Count-1 throws ArgumentOutOfRangeException.
            get { return (clsRunway)List[index]; }
            set { List[index] = value; }
        }

        /// <summary>
        /// Clears the list of runways.
        /// </summary>
        public void Clear()
        {
            List.Clear();
        }
    }
}
