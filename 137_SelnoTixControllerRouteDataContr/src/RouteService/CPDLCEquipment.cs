/*
 * Declares a Newtonsoft.Json-serialized group of seven boolean CPDLC datalink flags. Each flag is
 * read and written under the all-lower-case key given in its JsonProperty attribute, not under the
 * property name.
 */
using Newtonsoft.Json;

namespace SelnoTix.Controller.RouteDataController.RouteService {
    [JsonObject("cpdlcEquipment")]
    public class CPDLCEquipment {
        [JsonProperty("atnvdlMode2")]
        public bool ATNVDLMode2 { get; set; }

        [JsonProperty("fans1ahfdl")]
        public bool FANS1AHFDL { get; set; }

        [JsonProperty("fans1avdlModeA")]
        public bool FANS1AVDLModeA { get; set; }

        [JsonProperty("fans1avdlMode2")]
        public bool FANS1AVDLMode2 { get; set; }

        [JsonProperty("fans1asatcominmarsat")]
        public bool FANS1ASATCOMINMARSAT { get; set; }

        [JsonProperty("fans1asatcommtsat")]
        public bool FANS1ASATCOMMTSAT { get; set; }

        [JsonProperty("fans1asatcomirdium")]
        public bool FANS1ASATCOMIRDIUM { get; set; }
    }
}
