/*
 * Data contracts of the request that opens the runway analysis UI for one flight. The request
 * carries the flight specification (user, the airports with their weather, and the aircraft), the
 * flight times and the enroute button flag. Each class is a DataContract under its own name, and
 * only its DataMember properties are serialized. Time carries a value with its unit and turns
 * itself into a TimeSpan.
 */
using System;
using System.Runtime.Serialization;

namespace SelnoTix.UIWrapperService.DataContracts
{
    /// <summary>
    /// Request of ICallUIService.OpenGarneRixUI: the flight whose runway analysis the GarneRix UI opens.
    /// </summary>
    [DataContract(Name = "OpenUIRequest")]
    public class OpenUIRequest
    {
        [DataMember]
        public RWAFlightSpecification FlightSpecification { get; set; }

        [DataMember]
        public FlightTimes Times { get; set; }

        [DataMember]
        public bool EnableEnrouteButton { get; set; }
    }

    [DataContract(Name = "RWAFlightSpecification")]
    public class RWAFlightSpecification
    {
        /// <summary>
        /// Identifies the flight specification; the reply carries it back as a string in
        /// RWACalculationResult.FlightSpecGuid.
        /// </summary>
        [DataMember]
        public Guid FlightSpecGuid { get; set; }

        [DataMember]
        public string FlightNumber { get; set; }

        [DataMember]
        public User User { get; set; }

        [DataMember]
        public Airport DepartureAirport { get; set; }

        [DataMember]
        public Airport DestinationAirport { get; set; }

        [DataMember]
        public Airport ALT1 { get; set; }

        [DataMember]
        public Airport ALT2 { get; set; }

        [DataMember]
        public Airport DALT { get; set; }

        [DataMember]
        public Aircraft Acft { get; set; }
    }

    [DataContract(Name = "User")]
    public class User
    {
        [DataMember]
        public string UserName { get; set; }

        [DataMember]
        public string Password { get; set; }

        [DataMember]
        public Account Account { get; set; }
    }

    [DataContract(Name = "Airport")]
    public class Airport
    {
        [DataMember]
        public string ICAOCode { get; set; }

        [DataMember]
        public WeatherConditions Weather { get; set; }
    }

    [DataContract(Name = "Aircraft")]
    public class Aircraft
    {
        [DataMember]
        public string TailNumber { get; set; }

        [DataMember]
        public string Type { get; set; }

        [DataMember]
        public string Engine { get; set; }
    }

    [DataContract(Name = "FlightTimes")]
    public class FlightTimes
    {
        [DataMember]
        public DateTime ScheduledTimeOfDeparture { get; set; }

        [DataMember]
        public DateTime EstimatedTimeOfArrival { get; set; }

        /// <summary>Offset of the first alternate's arrival from the destination's.</summary>
        [DataMember]
        public Time Alternate1Time { get; set; }

        [DataMember]
        public Time Alternate2Time { get; set; }
    }

    [DataContract(Name = "Time")]
    public class Time
    {
        [DataMember]
        public double Value { get; set; }

        [DataMember]
        public TimeUnit Unit { get; set; }

        /// <summary>
        /// Converts Value by Unit: Seconds and Hours are matched explicitly, and every other unit
        /// falls to the default branch and is read as minutes. Example: Value 1.5 with Hours gives
        /// 1 h 30 min, and Value 90 with any unit other than Seconds or Hours also gives 1 h 30
        /// min.
        /// </summary>
        public TimeSpan AsTimeSpan()
        {
            switch (Unit)
            {
                case TimeUnit.Seconds: return TimeSpan.FromSeconds(Value);
                case TimeUnit.Hours: return TimeSpan.FromHours(Value);
                // Fractional values keep their fraction here, as in the other two branches, since
                // the FromX methods take a double.
                default: return TimeSpan.FromMinutes(Value);
            }
        }
    }
}
