/*
 * Holds the entries of the ATC other-information field, either empty or parsed from a
 * space-separated code string into EDTOATCOtherItemField objects whose ToString renders each entry
 * back.
 */
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace SelnoTix.Domain.ServiceInterfaces.Entity
{
    [DataContract(Name= "ATCOtherItemFieldList")]
    public class EDTOATCOtherItemFieldList
    {
        /// <summary>
        /// Deserialization does not run constructors, so an object read without this member still
        /// holds a null list.
        /// </summary>
        public EDTOATCOtherItemFieldList()
        {
            ATCOtherItemFields = new List<EDTOATCOtherItemField>();
        }

        public EDTOATCOtherItemFieldList(string otherInfoCode)
        {
            ATCOtherItemFields = GenerateOtherInfoList(otherInfoCode);
        }

        /// <summary>
        /// Splits on single spaces, then splits each token on '/'. "AB/CD EF" gives Key AB with
        /// Text CD and Key EF with null Text. Text after a second slash is dropped, and two
        /// adjacent spaces produce an entry with an empty Key. Null or whitespace input gives an
        /// empty list.
        /// </summary>
        private List<EDTOATCOtherItemField> GenerateOtherInfoList(string otherInfoCode)
        {
            var otherInfoList = new List<EDTOATCOtherItemField>();
            if (!string.IsNullOrWhiteSpace(otherInfoCode))
            {
                var infoList = otherInfoCode.Split(' ');
                foreach (var listItem in infoList)
                {
                    var res = listItem.Split('/');
                    var key = new EDTOATCOtherItemField();

                    if(res.Length > 1)
                    {
                        var fKey = res[0];
                        var fText = res[1];

                        key.Key = fKey;
                        key.Text = fText;
                    }
                    else
                    {
                        key.Key = res[0];
                    }
                    
                    otherInfoList.Add(key);
                }
            }
            return otherInfoList;
        }

        [DataMember]
        public List<EDTOATCOtherItemField> ATCOtherItemFields { get; set; }
    }
}
