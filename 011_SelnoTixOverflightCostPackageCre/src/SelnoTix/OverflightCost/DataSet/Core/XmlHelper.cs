/*
 * Checks whether a string parses as well-formed XML.
 */
using System.Xml;

namespace SelnoTix.OverflightCost.DataSet.Core
{
    public class XmlHelper
    {
        public static bool IsValidXML(string xml)
        {
            try
            {
                // A null resolver stops external resources from being fetched while parsing.
                new XmlDocument { XmlResolver = null }.LoadXml(xml);
                return true;
            }
            catch (XmlException)
            {
                return false;
            }
        }
    }
}
