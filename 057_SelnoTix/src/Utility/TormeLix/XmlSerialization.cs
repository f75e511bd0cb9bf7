using System;
using System.IO;
using System.Xml;
using System.Xml.Serialization;
using System.Text;

namespace SelnoTix.Utility.TormeLix
{

    /// <summary>
    /// Provides methods to quickly serialize an object to xml;Serialize an xml file to an object.
    /// </summary>
    public class XmlSerialization
    {

        /// <summary>
        /// Formats the specified xml document.
        /// </summary>
        /// <param name="xml">The xml document.</param>
        /// <returns></returns>
        public static string FormatXml(string xml)
        {
            if (xml == null) throw new ArgumentNullException("xml");
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(xml);
            return FormatXml(doc);
        }

        public static string FormatXml(XmlDocument doc)
        {
            if (doc == null) throw new ArgumentNullException("doc");
            // A plain StringWriter makes the written declaration, if the document has one, keep
            // its own text while the output is UTF-16.
            using (StringWriter sw = new StringWriter())
            using (XmlTextWriter tx = new XmlTextWriter(sw))
            {
                // Indented output only adds whitespace between elements; content inside
                // mixed-content elements is left as is.
                tx.Formatting = Formatting.Indented;
                doc.WriteTo(tx);
                return sw.ToString();
            }
        }

        /// <summary>
        /// Keeps the XML declaration; the overload below can omit it.
        /// </summary>
        public static string ObjectToXml(object obj, System.Text.Encoding encoding, string nameSpace)
        {
            return ObjectToXml(obj, encoding, nameSpace, false);
        }

        /// <summary>
        /// Serializes the object to the familiar XML format
        /// </summary>
        /// <param name="obj">The object to serialize.</param>
        /// <returns></returns>
        public static string ObjectToXml(object obj, System.Text.Encoding encoding, string nameSpace, bool omitXmlDeclaration)
        {
            var settings = new XmlWriterSettings()
            {
                OmitXmlDeclaration = omitXmlDeclaration,
                Encoding = encoding,
                Indent = true
            };
            return ObjectToXml(obj, nameSpace, settings);
        }

        public static string ObjectToXml(object obj, string nameSpace, XmlWriterSettings writerSettings)
        {
            // A null object gives null rather than an empty document, so callers must check the
            // result.
            if (obj == null)
                return null;
            if (writerSettings == null) throw new ArgumentNullException("writerSettings");
            // The serializer uses the runtime type, so a derived instance serializes with its own
            // members and root name.
            XmlSerializer xs = new XmlSerializer(obj.GetType(), nameSpace);
            // The writer's reported encoding decides the declaration's encoding attribute; the
            // text itself stays a .NET string.
            using (StringWriterWithEncoding sw = new StringWriterWithEncoding(new StringBuilder(), writerSettings.Encoding))
            using (XmlWriter tx = XmlWriter.Create(sw, writerSettings))
            {
                xs.Serialize(tx, obj);
                return sw.ToString();
            }
        }


        /// <summary>
        /// Converts an XML file to an object.
        /// </summary>
        /// <param name="xmlFile">The XML file.</param>
        /// <param name="nameSpace">The name space.</param>
        /// <returns></returns>
        public static T ObjectFromXmlFile<T>(string xmlFile, string nameSpace)
        {
            // The path is opened as a file or URI by XmlReader; a missing file throws before the
            // serializer is built.
            using (XmlReader tx = XmlReader.Create(xmlFile))
            {
                XmlSerializer xs = new XmlSerializer(typeof(T), nameSpace);
                return (T)xs.Deserialize(tx);
            }
        }

        /// <summary>
        /// Deserializes xml into an object graph.
        /// </summary>
        /// <param name="objectType">The type of the object to create.</param>
        /// <returns></returns>
        public static object ObjectFromXml(string xml, Type objectType)
        {
            // A null string throws from StringReader before any parsing.
            using (StringReader sr = new StringReader(xml))
            using (XmlReader tx = XmlReader.Create(sr))
            {
                // No default namespace is passed here, so the root element must match the type's
                // own namespace mapping.
                XmlSerializer xs = new XmlSerializer(objectType);
                return xs.Deserialize(tx);
            }
        }

        /// <summary>
        /// Deserializes xml into an object.
        /// </summary>
        /// <param name="nameSpace">The default namespace.</param>
        /// <returns></returns>
        public static T ObjectFromXml<T>(string xml, string nameSpace)
        {
            using (StringReader sr = new StringReader(xml))
            using (XmlReader tx = XmlReader.Create(sr))
            {
                // The namespace must match the document's default namespace, or deserialization
                // fails on the root element.
                XmlSerializer xs = new XmlSerializer(typeof(T), nameSpace);
                return (T)xs.Deserialize(tx);
            }
        }
    }
}
