/*
 * Declares the Newtonsoft.Json root object that groups aircraft equipment and surveillance
 * equipment under the keys "aircraftEquipment" and "aircraftSurveillanceEquipment".
 */
using Newtonsoft.Json;

namespace SelnoTix.Controller.RouteDataController.RouteService {
    [JsonObject("equipment")]
    public class Equipment {
        /// <summary>
        /// Aircraft equipment
        /// </summary>
        [JsonProperty("aircraftEquipment")]
        public AircraftEquipment AircraftEquipment { get; set; }

        /// <summary>
        /// Aircraft surveillance equipment
        /// </summary>
        [JsonProperty("aircraftSurveillanceEquipment")]
        public AircraftSurveillanceEquipment AircraftSurveillanceEquipment { get; set; }
    }
}
