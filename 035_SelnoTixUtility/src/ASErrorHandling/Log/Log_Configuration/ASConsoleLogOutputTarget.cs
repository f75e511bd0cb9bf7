/*
 * Describes a console destination for log output and turns it into a log4net ConsoleAppender
 * element in a configuration XmlDocument. The chosen stream decides the appender's unique name,
 * its target element (Console.Out or Console.Error) and whether any appender exists at all: with
 * None nothing is written and no appender name is reported.
 */
using System;
using System.Collections.Generic;
using System.Xml;
namespace SelnoTix.Utility.ASErrorHandling.Log.Log_Configuration
{
    public class ASConsoleLogOutputTarget :ASLogOutputTarget
    {
        public enum ConsoleStream
        {
            None,
            StdOut,
            StdErr
        }

        /// <summary>
        /// Read by every name and XML method, so changing it through Stream after construction also
        /// changes GetUniqueName, for example from "Debug.Console[StdOut]" to
        /// "Debug.Console[StdErr]".
        /// </summary>
        private ConsoleStream m_Stream;

        public ASConsoleLogOutputTarget(string instanceName, ConsoleStream stream = ConsoleStream.StdOut) : base(instanceName)
        {
            m_Stream = stream;
        }
        public override string GetUniqueName()
        {
            return InstanceName + ".Console[" + m_Stream.ToString() + "]";
        }
        public override bool CreateAppenderConfiguration(XmlDocument doc)
        {
            // None produces no appender, and ExtractAppenderNames returns no name for it.
            if (m_Stream == ConsoleStream.None)
                return true;

            XmlElement element = createAppender(doc, GetUniqueName(), "log4net.Appender.ConsoleAppender");
            element = createStreamElement(element);

            if (element != null)
                return doc.DocumentElement.AppendChild(element) != null;

            return false;
        }
        /// <summary>
        /// Adds the target child to the appender: StdOut gives "Console.Out", and any other stream
        /// that is not None gives "Console.Error".
        /// </summary>
        private XmlElement createStreamElement(XmlElement element)
        {
            if (m_Stream == ConsoleStream.None)
                return element;

            string streamName;
            if (m_Stream == ConsoleStream.StdOut)
                streamName = "Console.Out";
            else
                streamName = "Console.Error";

            return CreateSimpleElementValue(element, "target", "value", streamName);
        }
        public override IEnumerable<string> ExtractAppenderNames()
        {
            if (m_Stream == ConsoleStream.None)
                return new List<string>();
            return new List<string> { GetUniqueName() };
        }
        public override string GetDefaultConversionPattern()
        {
            return "%-4timestamp [%thread] %-5level %logger %ndc - %message%newline";
        }
        public ConsoleStream Stream {
            get { return m_Stream; }
            set { m_Stream = value; }
        }
    }
}
