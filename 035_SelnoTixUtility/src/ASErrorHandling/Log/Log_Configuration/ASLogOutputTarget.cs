/*
 * Base for every log destination: it holds an instance name and a conversion pattern and builds
 * the common appender skeleton that subclasses fill in. Subclasses supply the unique appender
 * name, write their appender into the document and report the names that a logger must reference;
 * the configuration class calls these to produce the log4net XML.
 */
using System.Collections.Generic;
using System.Xml;
namespace SelnoTix.Utility.ASErrorHandling.Log.Log_Configuration
{
    public abstract class ASLogOutputTarget
    {
        private string m_ConversionPattern;
        private string m_Name;
        public abstract bool CreateAppenderConfiguration(XmlDocument document);
        public abstract IEnumerable<string> ExtractAppenderNames();
        public abstract string GetDefaultConversionPattern();
        public abstract string GetUniqueName();

        protected ASLogOutputTarget(string name)
        {
            m_Name = name;
            // This calls an override before the derived constructor body runs, so overrides must
            // return a constant and not read fields of the derived class.
            m_ConversionPattern = GetDefaultConversionPattern();
        }

        /// <summary>
        /// Returns an unattached appender element with a PatternLayout child; the caller adds its
        /// own children and appends it to the document. The pattern is read at this point, so a
        /// ConversionPattern set after construction still takes effect.
        /// </summary>
        protected virtual XmlElement createAppender(XmlDocument doc, string name, string appender)
        {
            var appenderElement = doc.CreateElement("appender");
            appenderElement.SetAttribute("name", name);
            appenderElement.SetAttribute("type", appender);

            XmlElement layout = doc.CreateElement("layout");
            layout.SetAttribute("type", "Log4net.Layout.PatternLayout");
            XmlElement conversionPattern = doc.CreateElement("conversionPattern");
            conversionPattern.SetAttribute("value", ConversionPattern);
            layout.AppendChild(conversionPattern);
            appenderElement.AppendChild(layout);

            return appenderElement;
        }

        public string ConversionPattern
        {
            get { return m_ConversionPattern; }
            set { m_ConversionPattern = value; }
        }
        public string InstanceName
        {
            get { return m_Name; }
        }

        /// <summary>
        /// Returns null when element or either name is null or empty. Otherwise it adds a child
        /// element elementName with attribute attribName set to value, and returns element.
        /// </summary>
        protected virtual XmlElement CreateSimpleElementValue(XmlElement element, string elementName, string attribName, string value)
        {
            if (element == null || string.IsNullOrEmpty(elementName) || string.IsNullOrEmpty(attribName))
                return null;

            XmlElement child = element.OwnerDocument.CreateElement(elementName);
            child.SetAttribute(attribName, value);
            element.AppendChild(child);
            return element;
        }
    }
}
