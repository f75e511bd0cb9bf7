/*
 * Reads and writes any XML-serializable type to a file with XmlSerializer, opening and disposing
 * the file stream within each call.
 */
using System.IO;
using System.Xml.Serialization;

namespace SelnoTix.OverflightCost.XmlSource
{
    public class OverflightCostXmlSerializer
    {
        public static T Load<T>(string filepath)
        {
            var serializer = new XmlSerializer(typeof(T));

            using (var infile = File.OpenRead(filepath))
            {
                return (T)serializer.Deserialize(infile);
            }
        }

        public static void Save<T>(T model, string filepath)
        {
            var serializer = new XmlSerializer(typeof(T));
            // FileMode.Create truncates an existing file, so a shorter model leaves none of the
            // old content behind.
            using (var outfile = File.Open(filepath, FileMode.Create, FileAccess.ReadWrite))
            {
                serializer.Serialize(outfile, model);
            }
        }
    }
}
