/*
 * Serves as the base for adapters that turn data into ARINC 633 XML and back. Subclasses supply
 * the conversion, the validation and the version string. This class holds the namespace and schema
 * constants and static helpers: serialization through XmlSerialization bound to the ARINC 633
 * namespace, building extension elements, and formatting numbers as XML text.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;

using SelnoTix.Utility.TormeLix;

namespace SelnoTix.Domain.BelvaTo
{
    public abstract class MArinc633Adapter
    {
        #region Private Properties
        private const string ARINC633NameSpace = "http://aeec.aviation-ia.net/633";
        /// <summary>
        /// Namespace given to every element CreateExtraElement builds by name, separate from the
        /// ARINC 633 namespace used for serialization.
        /// </summary>
        private const string ARINC633OtherNameSpace = "http://provider.example";
        private const string ARINC633SchemaName = "FlightPlan.xsd";
        #endregion
        #region Properties
        public static string Arinc633NameSpace
        {
            get { return ARINC633NameSpace; }
        }

        /// <summary>
        /// Pairs the namespace and the schema file name with a space between them, the form an
        /// xsi:schemaLocation value takes.
        /// </summary>
        public static string Arinc633SchemaLocation
        {
            get
            {
                return string.Format("{0} {1}", ARINC633NameSpace, ARINC633SchemaName);
            }
        }

        public static string Arinc633SchemaName
        {
            get
            {
                return ARINC633SchemaName;
            }
        }

        protected abstract string Arinc633Version { get; }
        #endregion

        #region Public Methods
        /// <summary>
        /// Parameters and results are typed as object, so each subclass decides which data and XML
        /// forms it accepts and returns.
        /// </summary>
        public abstract object DataToXml(object data);
        public abstract object DataFomXml(object data);

        public abstract bool ValidateXml(string xml);
        #endregion

        #region Protected Methods
        protected static XmlElement CreateExtraElement(ExtraElementData elementData)
        {
            XmlElement retval = null;
            return retval;
        }

        /// <summary>
        /// Returns null when nodeName is null or empty. Otherwise the element belongs to a fresh
        /// XmlDocument, so a caller appending it to another document must import it.
        /// </summary>
        protected static XmlElement CreateExtraElement(string nodeName, string value, Dictionary<string, string> attributes = null, List<ExtraElementData> childList = null, List<XmlNode> childNodeList = null)
        {
            XmlElement retval = null;

            XmlDocument doc = new XmlDocument();
            if (!string.IsNullOrEmpty(nodeName))
            {
                retval = doc.CreateElement(nodeName, ARINC633OtherNameSpace);

                // Text is set before any children are appended, because assigning InnerText
                // afterwards would replace those children.
                if (!string.IsNullOrEmpty(value))
                {
                    retval.InnerText = value;
                }

                if (childNodeList != null && childNodeList.Count > 0)
                {
                    foreach (XmlNode child in childNodeList)
                    {
                        // ImportNode deep-copies each node into this document; appending a node
                        // owned by another document directly would throw.
                        retval.AppendChild(doc.ImportNode(child, true));
                    }
                }

                if (childList != null && childList.Count > 0)
                {
                    foreach (ExtraElementData child in childList)
                    {
                        retval.AppendChild(doc.ImportNode(CreateExtraElement(child), true));
                    }
                }

                // Attributes get no namespace, and SetAttribute overwrites an attribute of the
                // same name.
                if (attributes != null && attributes.Count > 0)
                {
                    foreach (string attrName in attributes.Keys)
                    {
                        retval.SetAttribute(attrName, attributes[attrName]);
                    }
                }
            }
            return retval;
        }

        /// <summary>
        /// Null gives null, 0 gives "0" and 7 gives "7", while -3 throws with the message Integer
        /// (-3) negative!.
        /// </summary>
        protected static string ParseNonNegativeIntegerToString(int? input)
        {
            string retval = null;
            try
            {
                if (input != null)
                {
                    if (IsPositive(input.Value) || IsZero(input.Value))
                    {
                        retval = Convert.ToString(input);
                    }
                    else
                    {
                        throw new Exception(string.Format("Integer ({0}) negative!", input));
                    }
                }
            }
            catch (Exception oEx)
            {
                // Only the message is carried over, so callers see the same text in a plain
                // Exception.
                throw new Exception(oEx.Message);
            }
            return retval;
        }

        protected static string ParseFloatToXmlText(float? value)
        {
            string retval = null;
            if (value != null)
            {
                // Convert.ToString follows the current culture and may write a comma separator;
                // the replace turns 0,82 into 0.82.
                retval = Convert.ToString(value).Replace(',', '.');
            }
            return retval;
        }

        protected static T ObjectFromXmlFile<T>(string xmlFile)
        {
            return XmlSerialization.ObjectFromXml<T>(xmlFile, ARINC633NameSpace);
        }

        protected static T ObjectFromXml<T>(string xml)
        {
            return XmlSerialization.ObjectFromXml<T>(xml, ARINC633NameSpace);
        }

        protected static string ObjectToXml(object obj)
        {
            return XmlSerialization.ObjectToXml(obj, Encoding.Default, ARINC633NameSpace);
        }
        #endregion

        #region Private Methods
        /// <summary>
        /// These compare against default(T), which is zero for numeric structs, so for 0 only
        /// IsZero is true.
        /// </summary>
        private static bool IsPositive<T>(T value) where T : struct, IComparable<T>
        {
            return value.CompareTo(default(T)) > 0;
        }

        private static bool IsNegative<T>(T value) where T : struct, IComparable<T>
        {
            return value.CompareTo(default(T)) < 0;
        }

        private static bool IsZero<T>(T value) where T : struct, IComparable<T>
        {
            return value.CompareTo(default(T)) == 0;
        }
        #endregion

    }
}
