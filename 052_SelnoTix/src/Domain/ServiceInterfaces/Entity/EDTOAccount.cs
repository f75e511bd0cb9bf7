/*
 * Data contract pairing an account's ICAO code with its account name.
 */
using System.Runtime.Serialization;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
    [DataContract(Name = "Account")]
    public class EDTOAccount
    {
        [DataMember]
        public string AccountICAO { get; set; }

        [DataMember]
        public string AccountName { get; set; }
    }
}
