/*
 * Stores a duration as a value plus a unit, for display or for conversion to TimeSpan.
 */
using System;
using System.Runtime.Serialization;
using System.ServiceModel;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
    [DataContract(Name = "Time")]
    public class EDTOTime
    {
        [DataMember]
        public double Value { get; set; }
        [DataMember]
        public TimeUnit Unit { get; set; }

        /// <summary>
        /// "g" gives the enum name, so 1.5 with Hours prints "1.5 Hours".
        /// </summary>
        public override string ToString()
        {
            return Value + " " + Unit.ToString("g");
        }

        /// <summary>
        /// A unit other than the three handled returns TimeSpan.MinValue as a marker; 1.5 with
        /// Minutes gives 90 seconds.
        /// </summary>
        public TimeSpan AsTimeSpan()
        {
            if (Unit == TimeUnit.Seconds)
                return TimeSpan.FromSeconds(Value);
            else if (Unit == TimeUnit.Minutes)
                return TimeSpan.FromMinutes(Value);
            else if (Unit == TimeUnit.Hours)
                return TimeSpan.FromHours(Value);
            else
                return TimeSpan.MinValue;
        }
    }
}
