using System.Runtime.Serialization;
using System.ServiceModel;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
    /// <summary>
    /// Route validation state
    /// </summary>
    [DataContract(Name = "EDTORouteValidationState")]
    public class EDTORouteValidationState
    {
        /// <summary>
        /// If the is NAV source is equal to the database state
        /// </summary>
        [DataMember]
        public bool? IsNAVValid { get; set; }
        /// <summary>
        /// Nullable so that "not checked" differs from "checked and failed".
        /// </summary>
        [DataMember]
        public bool? IsRegionValid { get; set; }
        [DataMember]
        public string NavValidationMessage { get; set; }
        /// <summary>
        /// Message text accompanies the nullable flags and may be null.
        /// </summary>
        [DataMember]
        public string CFMUValidationMessage { get; set; }
    }
}
