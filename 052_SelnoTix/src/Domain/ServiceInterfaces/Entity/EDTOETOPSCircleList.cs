/*
 * Wrapper holding a list of ETOPS circles.
 */
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
    [DataContract(Name = "ETOPSCircleList")]
    public class EDTOETOPSCircleList
    {
        /// <summary>
        /// Starts with an empty list, but deserialization skips constructors, so a read object may
        /// still hold null.
        /// </summary>
        public EDTOETOPSCircleList()
        {
            ETOPSCircles = new List<EDTOETOPSCircle>();
        }

        [DataMember]
        public List<EDTOETOPSCircle> ETOPSCircles { get; set; }
    }
}
