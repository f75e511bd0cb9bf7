/*
 * Converts typed data sets to and from XML text held in XmlDataSet records, using the System.Xml
 * XmlSerializer. One serializer per data type is built on first use and kept in a thread-safe
 * cache, so one instance can be shared. Serialize builds the record, and Deserialize passes the
 * XML string to XmlDataSet, which copies its metadata into the typed result.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.IO;
using System.Xml.Serialization;
using SelnoTix.OverflightCost.XmlSchema;

namespace SelnoTix.OverflightCost.PackageCreation.DataSet.Core
{
    public class DefaultXmlDataSetSerializer: IXmlDataSetSerializer
    {
        private readonly ConcurrentDictionary<Type, XmlSerializer> serializers = new ConcurrentDictionary<Type, XmlSerializer>();

        /// <summary>
        /// Under a race GetOrAdd may build the serializer twice, but only one is stored for each
        /// type.
        /// </summary>
        private XmlSerializer GetSerializer<T>() => serializers.GetOrAdd(typeof(T), t => new XmlSerializer(t));

        /// <summary>
        /// Serializes the specified data
        /// </summary>
        /// <typeparam name="T">Type of the data set</typeparam>
        /// <param name="data">Data</param>
        /// <returns>Serialized data</returns>
        public XmlDataSet Serialize<T>(string type, T data, IEnumerable<Guid> references, DataSetApprovalStates approvalState = DataSetApprovalStates.Draft) where T:DataSetBase
        {
            var serializer = GetSerializer<T>();

            using (var sw = new StringWriter())
            {
                serializer.Serialize(sw, data);

                var xmlData = sw.GetStringBuilder().ToString();

                // Key and timestamp come from the data and the author is empty. The load flag is
                // true because the XML is already in hand.
                return new XmlDataSet(data.Key, data.Timestamp, string.Empty, xmlData, type, references, approvalState, true);
            }
        }

        /// <summary>
        /// Deserializes the specified XML
        /// </summary>
        /// <typeparam name="T">Type of the data set</typeparam>
        /// <param name="xmlDataSet">XmlDataSet to deserialize</param>
        /// <returns>Deserialized data</returns>
        public TypedDataSet<T> Deserialize<T>(XmlDataSet xmlDataSet) where T:DataSetBase
        {
            return xmlDataSet.CreateTypedDataSet(s =>
            {
                var serializer = GetSerializer<T>();

                using (var sr = new StringReader(s))
                    return (T)serializer.Deserialize(sr);
            });
        }
    }
}
