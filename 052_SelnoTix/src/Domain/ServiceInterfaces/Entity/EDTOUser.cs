/*
 * Links a user name to an account object for serialization; nothing here creates the account.
 */
using System.Runtime.Serialization;
using System.ServiceModel;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
    [DataContract(Name = "User")]
    public class EDTOUser
    {
        [DataMember]
        public string UserName { get; set; }
        [DataMember]
        public EDTOAccount Account { get; set; }
        


    }
}
