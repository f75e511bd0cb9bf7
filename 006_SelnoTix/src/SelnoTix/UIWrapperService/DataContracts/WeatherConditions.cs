/*
 * Data contract grouping one set of weather readings; wind speed and QNH carry their own
 * unit-bearing types, while temperature, wind direction and wind component are bare numbers with
 * no unit attached.
 */
using System.Runtime.Serialization;

namespace SelnoTix.UIWrapperService.DataContracts
{
    [DataContract(Name = "WeatherConditions")]
    public class WeatherConditions
    {
        [DataMember]
        public double Temperature { get; set; }

        [DataMember]
        public int WindDirection { get; set; }

        [DataMember]
        public Speed WindSpeed { get; set; }

        [DataMember]
        public int WindComponent { get; set; }

        [DataMember]
        public Pressure QNH { get; set; }
    }
}
