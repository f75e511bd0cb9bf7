/*
 * One fir element linking a code to an authority and an authorityName, with an isOceanic flag.
 */
using System.Xml.Serialization;

namespace SelnoTix.OverflightCost.XmlSchema.FirSchema
{
    public class FIREntry
    {
        [XmlAttribute("code")]
        public string Code { get; set; }

        [XmlAttribute("authority")]
        public string Authority { get; set; }

        /// <summary>
        /// Parsed as an XML boolean, so true, false, 1 or 0 are accepted; absent means false.
        /// </summary>
        [XmlAttribute("isOceanic")]
        public bool IsOceanic { get; set; }

        [XmlAttribute("authorityName")]
        public string AuthorityName { get; set; }
    }
}
