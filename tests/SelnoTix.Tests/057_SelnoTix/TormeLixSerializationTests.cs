/*
 * Checks the deep-copy and XML serialization helpers on a small type marked Serializable. Clone
 * needs that attribute and refuses a type without it. The XML helpers write and read documents in
 * a given namespace, from text or from a file, and reindent XML text.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Xml;
using SelnoTix.Utilities.TormeLix;
using SelnoTix.Utility.TormeLix;
using Xunit;

namespace SelnoTix.Tests.TormeLix
{
    /// <summary>
    /// The attribute is what lets ObjectCopier copy it; the unmarked test class is refused.
    /// </summary>
    [Serializable]
    public class FlightLeg
    {
        public string From { get; set; }
        public List<string> Waypoints { get; set; }
    }

    public class TormeLixSerializationTests
    {
        const string Ns = "http://www.aviation-ia.com/aeec/SupplementaryData";

        [Fact]
        public void CloneMakesAnIndependentDeepCopy()
        {
            var leg = new FlightLeg { From = "EDDF", Waypoints = new List<string> { "TOBAK" } };
            // The list is copied too, so adding to the original afterwards leaves the copy
            // unchanged.
            var copy = ObjectCopier.Clone(leg);
            leg.Waypoints.Add("SPI");
            Assert.Equal(new[] { "TOBAK" }, copy.Waypoints);
            Assert.Null(ObjectCopier.Clone<FlightLeg>(null));
            Assert.Throws<ArgumentException>(() => ObjectCopier.Clone(this));
        }

        [Fact]
        public void ObjectToXmlNamesTheChosenEncoding()
        {
            var xml = XmlSerialization.ObjectToXml(new FlightLeg { From = "EDDF" }, Encoding.UTF8, Ns);
            Assert.StartsWith("<?xml version=\"1.0\" encoding=\"utf-8\"?>", xml);
            Assert.Contains("<FlightLeg", xml);
            Assert.Contains("xmlns=\"" + Ns + "\"", xml);
            // The fourth argument drops the XML declaration.
            Assert.DoesNotContain("<?xml", XmlSerialization.ObjectToXml(new FlightLeg(), Encoding.UTF8, Ns, true));
            Assert.Null(XmlSerialization.ObjectToXml(null, Encoding.UTF8, Ns));
        }

        [Fact]
        public void XmlReadsBackFromTextAndFile()
        {
            var xml = XmlSerialization.ObjectToXml(new FlightLeg { From = "EDDF", Waypoints = new List<string> { "TOBAK", "SPI" } }, Encoding.UTF8, Ns);
            Assert.Equal(new[] { "TOBAK", "SPI" }, XmlSerialization.ObjectFromXml<FlightLeg>(xml, Ns).Waypoints);
            var file = Path.GetTempFileName();
            File.WriteAllText(file, xml);
            try { Assert.Equal("EDDF", XmlSerialization.ObjectFromXmlFile<FlightLeg>(file, Ns).From); }
            finally { File.Delete(file); }
            // The overload taking a Type reads an element that has no namespace.
            Assert.Equal("LSZH", ((FlightLeg)XmlSerialization.ObjectFromXml("<FlightLeg><From>LSZH</From></FlightLeg>", typeof(FlightLeg))).From);
        }

        [Fact]
        public void DocumentInAnotherNamespaceIsRefused()
        {
            // A root in another namespace is not accepted.
            Assert.Throws<InvalidOperationException>(() => XmlSerialization.ObjectFromXml<FlightLeg>("<FlightLeg xmlns=\"urn:other\" />", Ns));
        }

        [Fact]
        public void FormatXmlIndentsElements()
        {
            // Children are indented by two spaces; line endings are normalised so the check holds
            // with either newline style.
            Assert.Equal("<a>\n  <b>1</b>\n</a>", XmlSerialization.FormatXml("<a><b>1</b></a>").Replace("\r\n", "\n"));
            Assert.Throws<ArgumentNullException>(() => XmlSerialization.FormatXml((XmlDocument)null));
        }
    }
}
