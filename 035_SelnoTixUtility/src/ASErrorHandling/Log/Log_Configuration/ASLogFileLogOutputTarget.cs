/*
 * Describes a rolling log file destination and writes it as an appender element whose file child
 * holds the given file name and whose maximumFileSize child is fixed. The unique name joins the
 * instance name and file name, for example "Warning.LogFile[PPSLog.log]".
 */
using System.Collections.Generic;
using System.Xml;

namespace SelnoTix.Utility.ASErrorHandling.Log.Log_Configuration
{
    public class ASLogFileLogOutputTarget : ASLogOutputTarget
    {
        private string m_LogFileName;
        /// <summary>
        /// Set only in the constructor to "1000KB", and this class never changes it, so every file
        /// target writes the same size limit.
        /// </summary>
        private string m_MaxFileSizeString;
        public ASLogFileLogOutputTarget(string instanceName, string logFileName) : base(instanceName)
        {
            m_LogFileName = logFileName;
            m_MaxFileSizeString = "1000KB";
        }
        public override string GetUniqueName()
        {
            return InstanceName + ".LogFile[" + m_LogFileName + "]";
        }
        public override bool CreateAppenderConfiguration(XmlDocument doc)
        {
            // The file and size children are appended after the layout child that createAppender
            // has already added.
            XmlElement element = createAppender(doc, GetUniqueName(), "Log4net.Appender.RollingFileAppender");
            XmlElement file = doc.CreateElement("file");
            file.SetAttribute("value", m_LogFileName);
            element.AppendChild(file);

            XmlElement maximumFileSize = doc.CreateElement("maximumFileSize");
            maximumFileSize.SetAttribute("value", m_MaxFileSizeString);
            element.AppendChild(maximumFileSize);
            if (element != null)
                return doc.DocumentElement.AppendChild(element) != null;

            return false;
        }
        public override IEnumerable<string> ExtractAppenderNames()
        {
            List<string> result = new List<string>();
            result.Add(GetUniqueName());
            return result;
        }
        public override string GetDefaultConversionPattern()
        {
            return "%-4timestamp [%thread] %-5level %logger %ndc - %message%newline";
        }
    }
}
