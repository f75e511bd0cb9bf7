/*
 * One key and text entry of the ATC other-information field, which renders itself back into
 * key/text form.
 */
using System.Runtime.Serialization;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
    [DataContract(Name = "ATCOtherItemField")]
    public class EDTOATCOtherItemField
    {
        /// <summary>
        /// An empty or null key yields an empty string. One leading slash is stripped from Text, so
        /// Key "AB" with Text "/CD" gives "AB/CD", and a null Text gives "AB/".
        /// </summary>
        public override string ToString()
        {
            if (string.IsNullOrEmpty(Key))
                return string.Empty;

            var key = Key;
            var value = Text;

            if (value != null && value.StartsWith("/"))
                value = value.Substring(1);

            return string.Format("{0}/{1}", key, value);
        }

        [DataMember]
        public string Key { get; set; }

        [DataMember]
        public string Text { get; set; }
    }
}
