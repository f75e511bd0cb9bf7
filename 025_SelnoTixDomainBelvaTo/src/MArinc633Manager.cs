/*
 * Single shared entry point that turns a flight log into ARINC 633 flight plan XML and validates
 * such XML. CreateFlightPlan passes the log to the adapter's DataToXml and, on a non-null result,
 * reparses it. It then drops the root's xmlns:xsd declaration and appends xsi:schemaLocation.
 * ValidateFlightPlan passes straight through to the adapter. One adapter instance, created in the
 * private constructor, serves every call.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;

using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.BelvaTo
{
    public sealed class MArinc633Manager
    {
        /// <summary>
        /// Lazy&lt;T&gt; in its default mode runs the constructor only once, even if several
        /// threads ask for the first instance at the same moment.
        /// </summary>
        public static MArinc633Manager Instance { get { return lazy.Value; } }

        /// <summary>
        /// Set once in the constructor; every conversion and validation goes through it.
        /// </summary>
        private MArinc633Adapter m_Adapter;

        private MArinc633Manager()
        {
            m_Adapter = new MArinc633V1FlightPlanAdapter();
        }

        /// <summary>
        /// Returns null when the adapter returns null; otherwise returns the rewritten XML string
        /// as object.
        /// </summary>
        public object CreateFlightPlan(IFlightLog flightLog)
        {            
            object flightPlan = m_Adapter.DataToXml(flightLog);
            if (flightPlan != null)
            {
                // The adapter's output must be an XML string, because ChangeRootAttributes casts
                // it to string and parses it.
                flightPlan = ChangeRootAttributes(flightPlan);
            }
            return flightPlan;
        }

        private static object ChangeRootAttributes(object flightPlan)
        {
            XmlDocument xmlDocument = new XmlDocument();
            xmlDocument.LoadXml((string)flightPlan);
            // A root with no attributes skips the rewrite entirely, so no schemaLocation is added
            // and the input comes back unchanged.
            if (xmlDocument.DocumentElement != null && xmlDocument.DocumentElement.Attributes.Count > 0)
            {
                XmlAttributeCollection attributeCollection = xmlDocument.DocumentElement.Attributes;
                XmlAttribute attribute = attributeCollection["xmlns:xsd"];
                if (attribute != null)
                {
                    attributeCollection.Remove(attribute);
                }
                // Fallback URI; if the root declares xmlns:xsi, that value is used instead, so the
                // new attribute binds to the URI the document already declares.
                string xsdNamespace = "http://www.w3.org/2001/XMLSchema-instance";
                XmlAttribute attribute1 = attributeCollection["xmlns:xsi"];
                if (attribute1 != null)
                {
                    xsdNamespace = attribute1.Value;
                }
                XmlAttribute newAttribute = xmlDocument.CreateAttribute(prefix: "xsi", localName: "schemaLocation", namespaceURI: xsdNamespace);
                newAttribute.Value = MArinc633Adapter.Arinc633SchemaLocation;
                xmlDocument.DocumentElement.Attributes.Append(newAttribute);
                // OuterXml re-serializes the whole document; with PreserveWhitespace left false,
                // insignificant whitespace from the adapter output is not kept.
                flightPlan = xmlDocument.OuterXml;
            }
            return flightPlan;
        }

        /// <summary>
        /// Returns whatever the adapter's ValidateXml reports for the given string.
        /// </summary>
        public bool ValidateFlightPlan(string flightPlanXml)
        {
            return this.m_Adapter.ValidateXml(flightPlanXml);
        }

        /// <summary>
        /// Exposes the adapter's static schema name through the manager.
        /// </summary>
        public string Arinc633SchemaFileName => MArinc633Adapter.Arinc633SchemaName;

        private static readonly Lazy<MArinc633Manager> lazy = new Lazy<MArinc633Manager>(() => new MArinc633Manager());
    }
}
