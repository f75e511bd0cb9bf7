using Newtonsoft.Json;

namespace SelnoTix.Controller.RouteDataController.RouteService {
    /// <summary>
    /// Holds free-text datalink capabilities as a list of strings, not as fixed flags.
    /// </summary>
    [JsonObject("datalinkCapabilities")]
    public class DatalinkCapabilities {

        /// <summary>
        /// A list of additional datalink capabilities
        /// </summary>
        [JsonProperty("capabilities")]
        public string[] Capabilities { get; set; }
    }
}
