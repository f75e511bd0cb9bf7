/*
 * Data contract carrying an account's code and name as two serialized string members.
 */
using System.Runtime.Serialization;

namespace SelnoTix.UIWrapperService.DataContracts
{
    [DataContract(Name = "Account")]
    public class Account
    {
        [DataMember]
        public string AccountICAO { get; set; }

        [DataMember]
        public string AccountName { get; set; }
    }
}
