/*
 * Abstract base that puts timestamp and key attributes on the root element of each derived data
 * set.
 */
using System;
using System.Xml.Serialization;

namespace SelnoTix.OverflightCost.XmlSchema
{
    public abstract class DataSetBase
    {
        /// <summary>
        /// Parsed as an XML date-time; a missing attribute leaves the default DateTime.
        /// </summary>
        [XmlAttribute("timestamp")]
        public DateTime Timestamp { get; set; }
        [XmlAttribute("key")]
        public Guid Key { get; set; }
    }
}
