// Client proxy of the scheduled-flight service: the flights scheduled for an account in a time
// window, each with its airports, times, crew, passengers, load and mass.
namespace SelnoTix.Foundation.ASWebServices.RetrieveScheduledFlightServiceReference
{
    using System;
    using System.Collections.Generic;
    using System.Runtime.Serialization;
    using System.ServiceModel;
    using System.ServiceModel.Channels;

    /// <summary>
    /// The contract namespace becomes part of each operation's SOAP action and message element
    /// names, so it has to match the service's own contract for calls to be understood.
    /// </summary>
    [ServiceContract(Namespace = "http://selnotix.aswebservices/retrievescheduledflight")]
    public interface IRetrieveScheduledFlight
    {
        /// <summary>
        /// Credentials go as plain string arguments of the call itself; from and to are the two
        /// ends of the time window whose flights come back.
        /// </summary>
        [OperationContract]
        ScheduledFlightCollection GetScheduledFlights(string accountName, string userName, string password, DateTime from, DateTime to);
    }

    /// <summary>
    /// Takes its binding and address from the caller, so no configuration section is read to reach
    /// the service.
    /// </summary>
    public class RetrieveScheduledFlightClient : ClientBase<IRetrieveScheduledFlight>, IRetrieveScheduledFlight
    {
        public RetrieveScheduledFlightClient(Binding binding, EndpointAddress remoteAddress) : base(binding, remoteAddress)
        {
        }

        /// <summary>
        /// Blocks until the reply arrives; a service fault or a broken connection comes out of this
        /// call as an exception from the channel.
        /// </summary>
        public ScheduledFlightCollection GetScheduledFlights(string accountName, string userName, string password, DateTime from, DateTime to)
            => Channel.GetScheduledFlights(accountName, userName, password, from, to);
    }

    /// <summary>
    /// ItemName makes each list element travel as a ScheduledFlight element; being a List, the
    /// reply can be filtered and indexed directly.
    /// </summary>
    [CollectionDataContract(ItemName = "ScheduledFlight")]
    public class ScheduledFlightCollection : List<ScheduledFlight>
    {
    }

    [DataContract]
    public class ScheduledFlight
    {
        [DataMember] public int ScheduledFlightId { get; set; }
        /// <summary>
        /// One of three ids a flight carries beside ScheduledFlightId and ExternalFlightId, each of
        /// a different type (int, Guid, string).
        /// </summary>
        [DataMember] public Guid Gufi { get; set; }
        [DataMember] public string ExternalFlightId { get; set; }
        [DataMember] public CustomReferences CustomReferences { get; set; }
        [DataMember] public AdditionalFlightPlanInfo AdditionalFlightPlanInfo { get; set; }
        [DataMember] public bool AutomaticProcessing { get; set; }
        [DataMember] public string AircraftRegistration { get; set; }
        [DataMember] public string IcaoFlightNumber { get; set; }
        [DataMember] public string CommercialFlightNumber { get; set; }
        /// <summary>
        /// Each airport's role is in its Type, so departure and destination are found by Type, not
        /// by their place in the array.
        /// </summary>
        [DataMember] public Airport[] Airports { get; set; }
        [DataMember] public DateTime ScheduledTimeOfDeparture { get; set; }
        [DataMember] public DateTime ScheduledTimeOfArrival { get; set; }
        [DataMember] public PassThrough[] PassThrough { get; set; }
        /// <summary>
        /// Each entry's Value is in that entry's Unit; nothing in this proxy converts between KG
        /// and LB, so a reader adding entries of mixed units has to convert them first.
        /// </summary>
        [DataMember] public Load[] AircraftLoad { get; set; }
        [DataMember] public Mass[] AircraftMass { get; set; }
        [DataMember] public Pax[] Passenger { get; set; }
        [DataMember] public Crew[] Crew { get; set; }
    }

    [DataContract]
    public class CustomReferences
    {
        [DataMember] public string MilID { get; set; }
        [DataMember] public string RefID { get; set; }
    }

    /// <summary>
    /// The second names are aliases of the first ones: Unknown and NotSet are both 0, Scheduled and
    /// Schedule 1, NonScheduled and NotScheduled 2, Other and NotDefined 5, so each pair compares
    /// equal; a field never set holds NotSet.
    /// </summary>
    public enum ATCFlightType { NotSet, Schedule, NotScheduled, General, Military, NotDefined, Unknown = NotSet, Scheduled = Schedule, NonScheduled = NotScheduled, Other = NotDefined }

    [DataContract]
    public class AdditionalFlightPlanInfo
    {
        [DataMember] public ATCFlightType AirTrafficControlTypeOfFlight { get; set; }
    }

    /// <summary>
    /// DivertAlternate shares 4 with Enroute, and DepartureAirport and ArrivalAirport share 0 and 1
    /// with Origin and Destination.
    /// </summary>
    public enum AirportType { Origin, Destination, Alternate1, Alternate2, Enroute, DepartureAirport = Origin, ArrivalAirport = Destination, DivertAlternate = Enroute }

    [DataContract]
    public class Airport
    {
        [DataMember] public AirportType Type { get; set; }
        [DataMember] public string Icao { get; set; }
    }

    /// <summary>A value the schedule hands through to the flight unchanged.</summary>
    [DataContract]
    public class PassThrough
    {
        [DataMember] public string Name { get; set; }
        [DataMember] public string Value { get; set; }
    }

    public enum LoadType { Load, Baggage, Mail, Cargo = Load }

    public enum LoadUnit { KG, LB, Kg = KG, Lb = LB }

    [DataContract]
    public class Load
    {
        [DataMember] public LoadType Type { get; set; }
        [DataMember] public LoadUnit Unit { get; set; }
        [DataMember] public double Value { get; set; }
    }

    /// <summary>
    /// ActualZeroFuelWeight is ZeroFuel under another name (both 1); PayWeight, as 0, is also what
    /// a Type never set holds.
    /// </summary>
    public enum MassType { PayWeight, ZeroFuel, TakeOff, ActualZeroFuelWeight = ZeroFuel }

    public enum MassUnit { KG, LB, Kg = KG, Lb = LB }

    [DataContract]
    public class Mass
    {
        [DataMember] public MassType Type { get; set; }
        [DataMember] public MassUnit Unit { get; set; }
        [DataMember] public double Value { get; set; }
    }

    /// <summary>
    /// Man and Woman equal Male (0) and Female (1); since Male is 0, a Pax whose Type was never set
    /// reads as Male.
    /// </summary>
    public enum PaxType { Male, Female, Child, Infant, Unknown, Adult, Man = Male, Woman = Female }

    [DataContract]
    public class Pax
    {
        [DataMember] public PaxType Type { get; set; }
        [DataMember] public int Quantity { get; set; }
    }

    /// <summary>A crew member: the duty code (PIC, FO, ACM, ACM2, CA1..CA6) and the person's code.</summary>
    [DataContract]
    public class Crew
    {
        [DataMember] public string Type { get; set; }
        [DataMember] public string Code { get; set; }
    }
}
