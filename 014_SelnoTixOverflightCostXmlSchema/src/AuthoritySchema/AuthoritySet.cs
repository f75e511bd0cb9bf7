/*
 * Root authoritySet element with a name attribute, the inherited timestamp and key, and an
 * authorities wrapper holding authority children.
 */
using System;
using System.Xml.Serialization;

namespace SelnoTix.OverflightCost.XmlSchema.AuthoritySchema
{
    [Serializable]
    [XmlRoot("authoritySet")]
    public class AuthoritySet : DataSetBase
    {
        [XmlAttribute("name")]
        public string Name { get; set; }

        [XmlArray("authorities")]
        [XmlArrayItem("authority")]
        public Authority[] Authorities { get; set; }
    }
}
