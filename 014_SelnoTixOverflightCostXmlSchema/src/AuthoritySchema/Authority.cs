/*
 * Describes one authority element with name, code and category attributes, a countries list of
 * plain strings, and a rules list whose entries can nest further rules.
 */
using System;
using System.Xml.Serialization;

namespace SelnoTix.OverflightCost.XmlSchema.AuthoritySchema
{
    [Serializable]
    public class Authority
    {
        /// <summary>
        /// Read from a countries wrapper element holding country children; if the wrapper is
        /// absent, the array stays null.
        /// </summary>
        [XmlArray("countries")]
        [XmlArrayItem("country")]
        public string[] Countries { get; set; }

        [XmlAttribute("name")]
        public string Name { get; set; }

        [XmlAttribute("code")]
        public string Code { get; set; }

        [XmlAttribute("category")]
        public string Category { get; set; }

        [XmlArray("rules")]
        [XmlArrayItem("rule")]
        public AuthorityRule[] Rules { get; set; }
    }
}
