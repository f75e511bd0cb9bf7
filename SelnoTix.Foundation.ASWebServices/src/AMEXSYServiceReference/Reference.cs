// Client proxy types of the AMEXSY flight-plan message service: the flight-plan list item (what its
// callers read of it).
namespace SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference
{
    using System;
    using System.Runtime.Serialization;

    [DataContract(Namespace = "http://selnotix.aswebservices/amexsy")]
    public partial class FPLListItem
    {
        [DataMember] public string ATCDep { get; set; }
        [DataMember] public string ATCDest { get; set; }
        [DataMember] public string FLTNumber { get; set; }
        [DataMember] public DateTime ATCDOF { get; set; }
    }
}
