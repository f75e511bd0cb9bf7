/*
 * Groups several log destinations so a category can write to all of them through one target.
 * Appender creation and name extraction are passed on to each held target, recursing into nested
 * composites, so the names of every leaf target come back as one flat list.
 */
using System;
using System.Collections.Generic;
using System.Xml;
namespace SelnoTix.Utility.ASErrorHandling.Log.Log_Configuration.Output_Targets
{
    public class ASCompositeOutputTarget : ASLogOutputTarget
    {
        /// <summary>
        /// Values are single bits so they can be combined; All is 1 | 2 | 4 | 8.
        /// </summary>
        public enum OutputTarget
        {
            None =0,
            Console = 1,
            DebugWindow =2,
            LogFile = 4,
            EventLog= 8,
            All =15
        }

        /// <summary>
        /// Keyed by the runtime type name of each target, so a composite holds at most one target
        /// per type.
        /// </summary>
        private Dictionary<string, ASLogOutputTarget> m_OutputTargets;

        public ASCompositeOutputTarget(string instanceName) : base(instanceName)
        {
            m_OutputTargets = new Dictionary<string, ASLogOutputTarget>();
        }
        public override bool CreateAppenderConfiguration(XmlDocument document)
        {
            foreach(var target in m_OutputTargets.Values)
            {
                if (!target.CreateAppenderConfiguration(document))
                    return false;
            }

            return true;
        }
        public override IEnumerable<string> ExtractAppenderNames()
        {
            List<string> result = new List<string>();
            foreach(var target in m_OutputTargets.Values)
            {
                var r = target.ExtractAppenderNames();
                if (r != null)
                    result.AddRange(r);
            }

            return result;
        }
        public override string GetUniqueName()
        {
            return InstanceName + ".CompositeLog[" + ExtractAppenderNames()?.ToString() + "]";
        }
        /// <summary>
        /// A second target of the same type replaces the first, so adding two file targets keeps
        /// only the later one; null is ignored.
        /// </summary>
        public void AddTarget(ASLogOutputTarget newTarget)
        {
            if (newTarget != null)
            {
                if (!m_OutputTargets.ContainsKey(newTarget.GetType().Name))
                    m_OutputTargets.Add(newTarget.GetType().Name, newTarget);
                else
                    m_OutputTargets[newTarget.GetType().Name] = newTarget;
            }
        }
        public override string GetDefaultConversionPattern()
        {
            return "%-4timestamp [%thread] %-5level %logger %ndc - %message%newline";
        }
    }
}
