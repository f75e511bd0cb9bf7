/*
 * Describes a Windows event log destination and writes it as a log4net EventLogAppender element,
 * naming it from the instance, application and log names. Example: instance "Fatal", application
 * "PPS" and log "Fatal" give "Fatal.EventLog[PPS.Fatal]".
 */
using System.Diagnostics;
using System.Collections.Generic;
using System.Xml;

namespace SelnoTix.Utility.ASErrorHandling.Log.Log_Configuration
{
    public class ASEventLogOutputTarget : ASLogOutputTarget
    {
        private string m_LogName;
        private string m_ApplicationName;
        /// <summary>
        /// Both names also go into GetUniqueName, so two event log targets with equal instance
        /// names get distinct appender names only if their application or log names differ.
        /// </summary>
        public ASEventLogOutputTarget(string targetName, string applicationName, string logName) : base(targetName)
        {
            m_ApplicationName = applicationName;
            m_LogName = logName;
        }
        public override string GetUniqueName()
        {
            return InstanceName + ".EventLog[" + m_ApplicationName + "." + m_LogName + "]";
        }
        public override bool CreateAppenderConfiguration(XmlDocument doc)
        {
            // The appender always gets an applicationname child; the logname child is added only
            // when a log name was given, so an empty or null log name leaves that element out.
            XmlElement element = createAppender(doc, GetUniqueName(), "log4net.Appender.EventLogAppender");
            XmlElement appName = doc.CreateElement("applicationname");
            appName.SetAttribute("value", m_ApplicationName);
            element.AppendChild(appName);

            if (!string.IsNullOrEmpty(m_LogName))
            {
                XmlElement logName = doc.CreateElement("logname");
                logName.SetAttribute("value", m_LogName);
                element.AppendChild(logName);
            }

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
