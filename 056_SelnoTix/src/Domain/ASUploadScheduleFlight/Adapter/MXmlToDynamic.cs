/*
 * Turns XML into nested ExpandoObjects, from a loaded file or a given element. Each child element
 * becomes a property named by its local name. The property holds trimmed text, a nested expando or
 * a list of these, and recursion handles deeper levels.
 */
using System.Collections.Generic;
using System.Dynamic;
using System.Linq;
using System.Xml.Linq;

namespace SelnoTix.Domain.ASUploadScheduleFlight.Adapter
{
    public class MXmlToDynamic
    {
        public static dynamic Parse(string fileName, XElement node = null)
        {
            return _getExpandoFromXml(fileName, node);
        }

        private static dynamic _getExpandoFromXml(string file, XElement node = null)
        {
            // Returns null when neither a path nor an element is given; a non-blank path replaces
            // the node argument.
            if (string.IsNullOrWhiteSpace(file) && node == null) return null;
            if (!string.IsNullOrWhiteSpace(file))
            {
                XDocument xDoc = XDocument.Load(file);
                node = xDoc.Root;
            }
            dynamic expando = new ExpandoObject();
            foreach(XElement el in node.Elements())
            {
                bool hasMultipleElements = false;
                // It is a list when type="list" or all children share one name, so <A><B>1</B></A>
                // yields A = ["1"]; childless elements have zero groups and stay scalar.
                hasMultipleElements = el.Attributes().Where(a => a.Name.LocalName.ToLower() == "type").Select(a => a.Value.ToLower()).FirstOrDefault() == "list"
                    || el.Elements().GroupBy(n => n.Name.LocalName).Count() == 1;
                var expandoDic = (IDictionary<string, dynamic>)expando;
                var listChild = new List<dynamic>();
                if (hasMultipleElements)
                {
                    foreach (XElement el2 in el.Elements())
                        listChild.Add(el2.HasElements ? _getExpandoFromXml(null, el2) : el2.Value.Trim());
                }
                else
                    listChild.Add(el.HasElements ? _getExpandoFromXml(null, el) : el.Value.Trim());

                // Repeated sibling names overwrite each other, so the last one wins.
                expandoDic[el.Name.LocalName] = hasMultipleElements ? listChild : listChild.FirstOrDefault();
            }
            return expando;
        }
    }
}
