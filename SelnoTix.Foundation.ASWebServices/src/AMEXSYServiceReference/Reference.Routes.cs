// Client proxy of the AMEXSY flight-plan message service as the route suggestions (047) use it: the routes
// that the account's flight plans between two airports were recently filed with.
namespace SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference
{
    using System;
    using System.Runtime.Serialization;
    using System.ServiceModel;

    /// <summary>
    /// A route filed with AMEXSY: the ATC route, its cruise level (the level of its first speed/level group) and
    /// flight level, its distance (0 when not known) and when it was last filed.
    /// </summary>
    [DataContract(Namespace = "http://selnotix.aswebservices/amexsy")]
    public class AMEXSYStoredRoute
    {
        [DataMember] public string AdepId { get; set; }
        [DataMember] public string DestId { get; set; }
        [DataMember] public string Route { get; set; }
        [DataMember] public string CruiseFL { get; set; }
        [DataMember] public string FL { get; set; }
        [DataMember] public double Distance { get; set; }
        [DataMember] public DateTime LastUsedDate { get; set; }
    }

    public partial interface IAMEXSY
    {
        [OperationContract] AMEXSYStoredRoute[] GetAMEXSYRouteList(string userName, string password, string departureAirport, string destinationAirport, DateTime departureTime);
    }

    public partial class AMEXSYClient
    {
        public AMEXSYStoredRoute[] GetAMEXSYRouteList(string userName, string password, string departureAirport, string destinationAirport, DateTime departureTime) =>
            Channel.GetAMEXSYRouteList(userName, password, departureAirport, destinationAirport, departureTime);
    }
}
