/*
 * Describes one route for serialization: flight level, route text, FMS id, distance, source
 * details and a nested validation state that is never created here and starts null.
 */
using System.Runtime.Serialization;
using System.ServiceModel;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
    [DataContract(Name = "Route")]
    public class EDTORoute
    {
        [DataMember]
        public int FlightLevel { get; set; }
        [DataMember]
        public string ATCRoute { get; set; }
        [DataMember]
        public string FMSId { get; set; }
        [DataMember]
        public double Distance { get; set; }
        [DataMember]
        public string SourceName { get; set; }
        [DataMember]
        public string SourceDescription { get; set; }
        /// <summary>
        /// Check if the route is CFMU valid
        /// </summary>
        [DataMember]
        public EDTORouteValidationState ValidationState { get; set; }
    }
}
