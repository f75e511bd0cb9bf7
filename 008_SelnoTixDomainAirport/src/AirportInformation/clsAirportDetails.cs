using System.Collections;

namespace SelnoTix.Domain.Airport.AirportInformation
{
    /// <summary>
    /// Details of a specific airport.
    /// </summary>
    public class clsAirportDetails : CollectionBase
    {
        /// <summary>
        /// Ctor.
        /// </summary>
        public clsAirportDetails()
        {
        }

        /// <summary>
        /// Adds a clsAirportDetail to the list.
        /// </summary>
        /// <param name="item">Airport detail to add.</param>
        public void Add(clsAirportDetail item)
        {
            List.Add(item);
        }
        /// <summary>
        /// Adds a clsAirportDetail to the list via constructor.
        /// </summary>
        public void Add(string headerText, string name, string telephone, string fax, string remarks, string email, string data1, string data2, string data3, string data4)
        {
            // The arguments go to the clsAirportDetail constructor in the same order.
            List.Add(new clsAirportDetail(headerText, name, telephone, fax, remarks, email, data1, data2, data3, data4));
        }

        /// <summary>
        /// Returns an airport detail based on the index.
        /// </summary>
        /// <param name="index">Index of airport detail being returned.</param>
        /// <returns>The airport details of this specific detail.</returns>
        public virtual clsAirportDetail this[int index]
        {
            get { return (clsAirportDetail)List[index]; }
            set { List[index] = value; }
        }

        /// <summary>
        /// Clears the list of this airport details.
        /// </summary>
        public void Clear()
        {
            List.Clear();
        }

        /// <summary>
        /// Clone of this airport details.
        /// </summary>
        /// <returns>Copy of this airport details.</returns>
        public clsAirportDetails Clone()
        {
            // Copies each entry through its own Clone() and keeps the original order. SetAirport
            // relies on this so stored details stay separate from the caller's.
            clsAirportDetails cloned = new clsAirportDetails();
            foreach (clsAirportDetail det in List)
            {
                cloned.Add((clsAirportDetail)det.Clone());
            }
            return cloned;
        }
    }
}
