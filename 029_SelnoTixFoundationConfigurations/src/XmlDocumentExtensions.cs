using System.Xml;
using System.Xml.Linq;

namespace SelnoTix.Foundation.ConfigurationsFoundation
{
    /// <summary>
    /// Moves a document between the LINQ to XML form the file lock helper reads and writes and the
    /// DOM form the corporate settings store walks and builds.
    /// </summary>
    internal static class XmlDocumentExtensions
    {
        public static XmlDocument ToXmlDocument(this XDocument document)
        {
            var result = new XmlDocument();
            using (XmlReader reader = document.CreateReader())
                result.Load(reader);
            return result;
        }

        public static XDocument ToXDocument(this XmlDocument document)
        {
            using (var reader = new XmlNodeReader(document))
                return XDocument.Load(reader);
        }
    }
}
