/*
 * Declares two Newtonsoft.Json-serialized classes: a set of mode S capability flags, and a
 * surveillance-equipment container that nests those flags alongside ADS capabilities and separate
 * mode A and mode C booleans. Each property uses the JSON key given in its JsonProperty attribute.
 */
using Newtonsoft.Json;

namespace SelnoTix.Controller.RouteDataController.RouteService {
    [JsonObject("aircraftModeSCapabilities")]
    public class AircraftModeSCapabilities {
        [JsonProperty("modeSCapable")]
        public bool ModeSCapable { get; set; }

        [JsonProperty("aircraftIdentification")]
        public bool AircraftIdentification { get; set; }

        [JsonProperty("pressureAltitude")]
        public bool PressureAltitude { get; set; }

        [JsonProperty("extendedSquitterADSB")]
        public bool ExtendedSquitterADSB { get; set; }

        [JsonProperty("enhancedSurveillance")]
        public bool EnhancedSurveillance { get; set; }
    }

    [JsonObject("aircraftSurveillanceEquipment")]
    public class AircraftSurveillanceEquipment {
        [JsonProperty("modeA")]
        public bool ModeA { get; set; }

        /// <summary>
        /// The property is named ModeAC, but it is read and written under the JSON key "modeC".
        /// </summary>
        [JsonProperty("modeC")]
        public bool ModeAC { get; set; }

        [JsonProperty("modeS")]
        public AircraftModeSCapabilities ModeS { get; set; }

        [JsonProperty("adsCapabilities")]
        public ADSCapabilities ADSCapabilities { get; set; }
    }
}
