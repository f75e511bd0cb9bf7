/*
 * Describes a wind type over the data contract: a numeric id, a name, whether it is a forecast
 * type, and a class name.
 */
using System.Runtime.Serialization;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
    [DataContract(Name = "WindType")]
    public class EDTOWindType
    {   [DataMember()]
        public int TypeId { get; set; }   
        [DataMember()]
        public string Name { get; set; }  
        [DataMember()]
        public bool IsForecastedType { get; set; }  
        [DataMember()]
        public string ClassName { get; set; }  
    }
}
