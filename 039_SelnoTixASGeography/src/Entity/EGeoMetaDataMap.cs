/*
 * Holds string attributes keyed by name and converts them to and from a single XML element. Each
 * entry becomes an attribute of an "EGeoMetaDataMap" element, with lone single quotes doubled on
 * the way out and every doubled quote collapsed on the way back in.
 */
using System;
using System.Collections.Generic;
using System.Xml.Linq;

namespace SelnoTix.ASGeography.Entity
{
    // this is just a wrapper for a dictionary object
    public class EGeoMetaDataMap
    {
        private Dictionary<string, string> m_ValueMap;
        public EGeoMetaDataMap()
        {
            m_ValueMap = new Dictionary<string, string>();
        }


        /// <summary>
        /// Keys must be valid XML names, because each one is turned into an attribute name; the
        /// value is quote-doubled before XElement applies its own escaping.
        /// </summary>
        public static XElement ToXML (EGeoMetaDataMap map)
        {
            XElement retVal = new XElement("EGeoMetaDataMap");
            foreach (var kv in map.m_ValueMap)
            {
                retVal.SetAttributeValue(kv.Key, xmlEncodeString(kv.Value));
            }
            return retVal;
        }

        /// <summary>
        /// Doubles every single quote not already followed by another one, recursing on the rebuilt
        /// string. Example: "a'b" is seen at index 1, not followed by a quote, so it becomes
        /// "a''b"; the recursive call finds "''" at 1 and stops, and so does the outer loop.
        /// </summary>
        private static string xmlEncodeString (string value)
        {
            // The step of two skips over a quote pair that has just been matched or created.
            for (int index = value.IndexOf("'"); index >= 0; index = value.IndexOf("'", index+2))
            {
                if (value.IndexOf("''", index)!= index)
                {
                    if (index == 0)
                        value = xmlEncodeString("'" + value) ;
                    else
                        value = xmlEncodeString(value.Substring(0, index + 1) + value.Substring(index));
                }
                if ( index >= value.Length - 2 )
                {
                    break;
                }

            }
            return value;
        }

        public static EGeoMetaDataMap FromXML (XElement mapElement)
        {
            EGeoMetaDataMap retVal = new EGeoMetaDataMap();
            if (mapElement.HasAttributes)
            {
                var attrs = mapElement.Attributes();
                foreach (var attr in attrs)
                {
                    // Replacing "''" with "'" reverses the doubling done by xmlEncodeString; a
                    // repeated attribute name would hit the duplicate-key check in AddMetaData.
                    retVal.AddMetaData(attr.Name.LocalName, attr.Value.Replace("''", "'"));
                }

            }

            return retVal;
        }
        public bool IsEmpty => m_ValueMap.Count == 0;

        /// <summary>
        /// Returns the inner dictionary itself, so entries added through it skip the duplicate
        /// check in AddMetaData.
        /// </summary>
        public IDictionary<string, string> AllData
        {
            get
            {
                return m_ValueMap;
            }
        }
        /// <summary>
        /// Throws KeyNotFoundException for a missing key; use TryLookupMetaData when the key may be
        /// absent.
        /// </summary>
        public string this [ string key ]
        {
            get => m_ValueMap[key];
        }

        public bool TryLookupMetaData(string key, out string value)
        {
            if (!m_ValueMap.ContainsKey(key))
            {
                value = null;
                return false;
            }
            else
            {
                value = m_ValueMap[key];
                return true;
            }
        }

        /// <summary>
        /// Throws on a duplicate key instead of overwriting, so every key keeps the first value
        /// given.
        /// </summary>
        public void AddMetaData(string key, string value)
        {
            if (m_ValueMap.ContainsKey(key))
            {
                throw new Exception("Duplicate key");
            }
            m_ValueMap.Add(key, value);
        }
    }
}
