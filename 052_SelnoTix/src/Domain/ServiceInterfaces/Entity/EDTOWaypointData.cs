/*
 * Carries one waypoint over the data contract: its id, its name, its latitude and longitude as
 * doubles, and a GridMORA value.
 */
using System.Runtime.Serialization;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
    [DataContract(Name = "EDTOWaypointData")]
    public class EDTOWaypointData
    {
        public override string ToString()
        {
            // Id ABC with name Alpha gives "ABC (Alpha)"; a null name gives "ABC ()" because
            // string concatenation treats null as empty.
            return WaypointId + " (" + WaypointName + ")";
        }

        [DataMember()]
        public string WaypointId { get; set; }

        [DataMember()]
        public double Longitude { get; set; }

        [DataMember()]
        public double Latitude { get; set; }

        [DataMember()]
        public string WaypointName { get; set; }

        [DataMember()]
        public double GridMORA { get; set; }
    }
}
