/*
 * Describes a destination that writes log output through log4net's OutputDebugStringAppender and
 * adds that appender to a configuration document. Its appender name is the instance name plus
 * ".DebugWindow", so targets built with the same instance name, such as the several "Debug" ones
 * in the debug preset, yield the same name.
 */
using System.Collections.Generic;
using System.Xml;

namespace SelnoTix.Utility.ASErrorHandling.Log.Log_Configuration
{
    public class ASDebugWindowLogOutputTarget : ASLogOutputTarget
    {
        public ASDebugWindowLogOutputTarget(string instanceName) : base(instanceName)
        {
        }
        public override string GetUniqueName()
        {
            return InstanceName + ".DebugWindow";
        }
        public override bool CreateAppenderConfiguration(XmlDocument doc)
        {
            XmlElement element = createAppender(doc, GetUniqueName(), "log4net.Appender.OutputDebugStringAppender");
            if (element != null)
                return doc.DocumentElement.AppendChild(element) != null;
            return false;
        }
        public override string GetDefaultConversionPattern()
        {
            return "%-4timestamp [%thread] %-5level %logger %ndc - %message%newline";
        }
        public override IEnumerable<string> ExtractAppenderNames()
        {
            List<string> result = new List<string>();
            result.Add(GetUniqueName());
            return result;

        }

    }
}
