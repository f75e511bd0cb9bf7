/*
 * Holds a setting for each of five categories (debug, info, warning, error, fatal), each with an
 * enabled flag and an output target, and turns them into log4net XML. The settings come from
 * static defaults, from one of four presets chosen by a LogLevel attribute, or from per-category
 * child elements of a Logging element. SetTypeConfiguration then writes an appender for every
 * enabled category's target and a logger for a type with one level and one reference per distinct
 * appender name. A static flag records whether logging was configured by a caller-supplied action
 * instead.
 */
using System.Collections.Generic;
using System.Xml;
using SelnoTix.Utility.ASErrorHandling.Log.Log_Configuration.Output_Targets;
using System;

namespace SelnoTix.Utility.ASErrorHandling.Log.Log_Configuration
{
    public class ASLogConfiguration
    {
        //Set to true by "ConfigureUsing"
        private static volatile bool externallyConfigured;

        /// <summary>
        /// Per-category settings; the parameterless constructor points them at the shared static
        /// defaults, while XML parsing replaces them with new objects or with those defaults.
        /// </summary>
        private ASLogCategoryConfiguration m_Info;
        private ASLogCategoryConfiguration m_Warning;
        private ASLogCategoryConfiguration m_Error;
        private ASLogCategoryConfiguration m_Fatal;
        private ASLogCategoryConfiguration m_Debug;

        /// <summary>
        /// Built once by the static constructor and shared by every instance that uses a default,
        /// so changing a property on one of them changes it for all those instances.
        /// </summary>
        private static readonly ASLogCategoryConfiguration s_DefaultInfo;
        private static readonly ASLogCategoryConfiguration s_DefaultWarning;
        private static readonly ASLogCategoryConfiguration s_DefaultError;
        private static readonly ASLogCategoryConfiguration s_DefaultFatal;
        private static readonly ASLogCategoryConfiguration s_DefaultDebug;

        public ASLogConfiguration()
        {
            m_Info = s_DefaultInfo;
            m_Warning = s_DefaultWarning;
            m_Error = s_DefaultError;
            m_Fatal = s_DefaultFatal;
            m_Debug = s_DefaultDebug;
        }

        /// <summary>
        /// Category fields start null; ParseConfig creates or assigns each one while parsing,
        /// unless a LogLevel preset fills all five first.
        /// </summary>
        public ASLogConfiguration(XmlElement element)
        {
            parseXMLConfiguration(element);
        }

        /// <summary>
        /// The defaults reuse target objects: consoleTarget serves Info and sits inside Fatal, and
        /// debugTarget serves Warning and Debug and sits inside Error and Fatal. Fatal's target is
        /// a composite of the console target and the Error composite, so it yields the names
        /// "Default.Console[StdOut]", "Default.DebugWindow" and "Default.LogFile[AppLog.log]".
        /// </summary>
        static ASLogConfiguration()
        {
            var consoleTarget = new ASConsoleLogOutputTarget("Default",ASConsoleLogOutputTarget.ConsoleStream.StdOut);
            var debugTarget = new ASDebugWindowLogOutputTarget("Default");
            var logTarget = new ASLogFileLogOutputTarget("Default", "AppLog.log");

            var tempDebugConfig = new ASCompositeOutputTarget("Default");
            tempDebugConfig.AddTarget(debugTarget);
            tempDebugConfig.AddTarget(logTarget);

            var tempInfoConfig = new ASCompositeOutputTarget("Default");
            tempInfoConfig.AddTarget(consoleTarget);
            tempInfoConfig.AddTarget(tempDebugConfig);

            s_DefaultInfo = new ASLogCategoryConfiguration(consoleTarget);
            s_DefaultWarning = new ASLogCategoryConfiguration(debugTarget);
            s_DefaultError = new ASLogCategoryConfiguration(tempDebugConfig);
            s_DefaultFatal = new ASLogCategoryConfiguration(tempInfoConfig);
            s_DefaultDebug = new ASLogCategoryConfiguration(debugTarget);
        }

        /// <summary>
        /// Any element not named Logging gets the shared default configuration rather than a new
        /// object.
        /// </summary>
        public static ASLogConfiguration Create(XmlElement element)
        {
            if (element.Name != "Logging")
                return (DefaultConfiguration);

            return (new ASLogConfiguration(element));
        }

        #region Public Interface

        public ASLogCategoryConfiguration Info
        {
            get { return (m_Info); }
            set { m_Info = value; }
        }

        public ASLogCategoryConfiguration Warning
        {
            get { return (m_Warning); }
            set { m_Warning = value; }
        }

        public ASLogCategoryConfiguration Error
        {
            get { return (m_Error); }
            set { m_Error = value; }
        }

        public ASLogCategoryConfiguration Fatal
        {
            get { return (m_Fatal); }
            set { m_Fatal = value; }
        }

        public ASLogCategoryConfiguration Debug
        {
            get { return (m_Debug); }
            set { m_Debug = value; }
        }

        public static ASLogCategoryConfiguration DefaultInfo => s_DefaultInfo;

        public static ASLogCategoryConfiguration DefaultWarning => s_DefaultWarning;

        public static ASLogCategoryConfiguration DefaultError => s_DefaultError;

        public static ASLogCategoryConfiguration DefaultFatal => s_DefaultFatal;

        public static ASLogCategoryConfiguration DefaultDebug => s_DefaultDebug;

        private static ASLogConfiguration s_DefaultConfiguration;
        /// <summary>
        /// Created on first read and kept; its categories are the static default objects.
        /// </summary>
        public static ASLogConfiguration DefaultConfiguration => s_DefaultConfiguration ?? (s_DefaultConfiguration = new ASLogConfiguration());

        /// <summary>
        /// Only one level is written, the least severe enabled one, so every enabled category
        /// passes the logger; enabling Debug gives "DEBUG" whatever the other flags are.
        /// </summary>
        private string GetLogLevel()
        {
            // With no category enabled the level stays "NONE"; with Debug and Info off and Warning
            // and Fatal on it is "WARN".
            string result = "NONE";

            if (m_Debug.IsEnabled)
                result = "DEBUG";
            else if (m_Info.IsEnabled)
                result = "INFO";
            else if (m_Warning.IsEnabled)
                result = "WARN";
            else if (m_Error.IsEnabled)
                result = "ERROR";
            else if (m_Fatal.IsEnabled)
                result = "FATAL";

            return result;
        }

        #region Configuration

        /// <summary>
        /// Parses one category element and reports whether parsing succeeded.
        /// </summary>
        protected delegate bool parseNodeDelegateType(XmlNode node);

        /// <summary>
        /// Resolves one category: if the named child exists, it makes sure config is an object
        /// (creating an empty one when null) and lets the delegate fill it; if the child is
        /// missing, config becomes the shared default for that category. The delegates write to the
        /// fields directly, not to config, so config must be passed by ref as that same field for
        /// the new object to be the one they fill.
        /// </summary>
        private bool ParseConfig(
            XmlElement element,
            string name,
            parseNodeDelegateType parseNodeDelegate,
            ref ASLogCategoryConfiguration config,
            ASLogCategoryConfiguration defaultConfig)
        {
            XmlNode node = element.SelectSingleNode(name);
            if (node != null)
            {
                if (config == null)
                    config = new ASLogCategoryConfiguration(null);

                if (!parseNodeDelegate(node))
                {
                    return false;
                }
            }
            else
            {
                config = defaultConfig;
            }

            return true;
        }

        /// <summary>
        /// A LogLevel preset takes priority: when one matches, the per-category child elements are
        /// not read at all. Otherwise each category is parsed in turn from DebugConfig, InfoConfig,
        /// WarningConfig, ErrorConfig and FatalConfig, and the || chain stops at the first delegate
        /// that returns false.
        /// </summary>
        protected virtual bool parseXMLConfiguration(XmlElement element)
        {
            if (element == null || !element.Name.Equals("Logging"))
                return false;

            if (ParseDefaultConfiguration(element))
                return true;

            if (!ParseConfig(element, "DebugConfig", parseDebugNode, ref m_Debug, s_DefaultDebug)
                || !ParseConfig(element, "InfoConfig", ParseInfoNode, ref m_Info, s_DefaultInfo)
                || !ParseConfig(element, "WarningConfig", ParseWarningNode, ref m_Warning, s_DefaultWarning)
                || !ParseConfig(element, "ErrorConfig", ParseErrorNode, ref m_Error, s_DefaultError)
                || !ParseConfig(element, "FatalConfig", ParseFatalNode, ref m_Fatal, s_DefaultFatal))
                return false;

            return true;
        }

        /// <summary>
        /// Returns true only for a recognised preset name, compared ignoring case. Any non-empty
        /// value first replaces all five categories with fresh objects, even an unknown one such as
        /// "Quiet", which then returns false and leaves those fresh objects for the per-category
        /// parsing to fill.
        /// </summary>
        private bool ParseDefaultConfiguration(XmlElement element)
        {
            string logLevel = element.GetAttribute("LogLevel");

            if (!string.IsNullOrEmpty(logLevel))
            {
                m_Debug = new ASLogCategoryConfiguration(null);
                m_Info = new ASLogCategoryConfiguration(null);
                m_Warning = new ASLogCategoryConfiguration(null);
                m_Error = new ASLogCategoryConfiguration(null);
                m_Fatal = new ASLogCategoryConfiguration(null);

                if (logLevel.Equals("Silent", StringComparison.CurrentCultureIgnoreCase))
                    return createSilentConfiguration(element);
                else if (logLevel.Equals("Debug", StringComparison.CurrentCultureIgnoreCase))
                    return createDebugConfiguration(element);
                else if (logLevel.Equals("Verbose", StringComparison.CurrentCultureIgnoreCase))
                    return createVerboseConfiguration(element);
                else if (logLevel.Equals("Normal", StringComparison.CurrentCultureIgnoreCase))
                    return createNormalConfiguration(element);
            }

            return false;
        }

        /// <summary>
        /// Enables all five categories. Several debug window targets share instance name "Debug",
        /// so they produce the same appender name "Debug.DebugWindow", which the logger ends up
        /// referencing once.
        /// </summary>
        private bool createDebugConfiguration(XmlElement element)
        {
            m_Debug.IsEnabled = true;
            var debugTarget = new ASCompositeOutputTarget("Debug");
            debugTarget.AddTarget(new ASConsoleLogOutputTarget("Debug",ASConsoleLogOutputTarget.ConsoleStream.StdErr));
            debugTarget.AddTarget(new ASEventLogOutputTarget("Debug", "PPS", "Debug"));
            debugTarget.AddTarget(new ASDebugWindowLogOutputTarget("Debug"));
            m_Debug.Target = debugTarget;

            m_Info.IsEnabled = true;
            m_Info.Target = new ASConsoleLogOutputTarget("Debug",ASConsoleLogOutputTarget.ConsoleStream.StdErr);

            m_Warning.IsEnabled = true;
            var warningTarget = new ASCompositeOutputTarget("Warning");
            warningTarget.AddTarget(new ASLogFileLogOutputTarget("Warning", "PPSLog.log"));
            warningTarget.AddTarget(new ASDebugWindowLogOutputTarget("Debug"));
            m_Warning.Target = warningTarget;

            m_Error.IsEnabled = true;
            var errorTarget = new ASCompositeOutputTarget("Error");
            errorTarget.AddTarget(new ASConsoleLogOutputTarget("ConsoleError",ASConsoleLogOutputTarget.ConsoleStream.StdErr));
            errorTarget.AddTarget(new ASDebugWindowLogOutputTarget("Debug"));
            m_Error.Target = errorTarget;

            m_Fatal.IsEnabled = true;
            var fatalTarget = new ASCompositeOutputTarget("Fatal");
            // Fatal reuses the Error composite object itself, so Error.Target must be set before
            // this line, and Fatal writes everywhere Error writes, plus the event log.
            fatalTarget.AddTarget(m_Error.Target);
            fatalTarget.AddTarget(new ASEventLogOutputTarget("Fatal", "PPS", "Fatal"));
            m_Fatal.Target = fatalTarget;

            return true;
        }

        /// <summary>
        /// Only Error and Fatal are enabled; the other three keep the fresh objects from
        /// ParseDefaultConfiguration with no target assigned here, and because only enabled
        /// categories are turned into XML, those targets are never read.
        /// </summary>
        private bool createSilentConfiguration(XmlElement element)
        {
            m_Debug.IsEnabled = false;
            m_Info.IsEnabled = false;
            m_Warning.IsEnabled = false;

            m_Error.IsEnabled = true;
            m_Error.Target = new ASConsoleLogOutputTarget("ConsoleError",ASConsoleLogOutputTarget.ConsoleStream.StdErr);


            m_Fatal.IsEnabled = true;
            var fatalTarget = new ASCompositeOutputTarget("Fatal");
            fatalTarget.AddTarget(m_Error.Target);
            fatalTarget.AddTarget(new ASEventLogOutputTarget("Fatal", "PPS", "Fatal"));
            m_Fatal.Target = fatalTarget;

            return true;
        }

        /// <summary>
        /// Sets exactly the same state as the Silent preset: Error goes to standard error, and
        /// Fatal goes to that target plus the event log.
        /// </summary>
        private bool createVerboseConfiguration(XmlElement element)
        {
            m_Debug.IsEnabled = false;
            m_Info.IsEnabled = false;
            m_Warning.IsEnabled = false;

            m_Error.IsEnabled = true;
            m_Error.Target = new ASConsoleLogOutputTarget("ConsoleError",ASConsoleLogOutputTarget.ConsoleStream.StdErr);


            m_Fatal.IsEnabled = true;
            var fatalTarget = new ASCompositeOutputTarget("Fatal");
            fatalTarget.AddTarget(m_Error.Target);
            fatalTarget.AddTarget(new ASEventLogOutputTarget("Fatal", "PPS", "Fatal"));
            m_Fatal.Target = fatalTarget;

            return true;
        }

        /// <summary>
        /// Warning, Error and Fatal are enabled. Debug and Info get targets but stay disabled, so
        /// they only take effect if IsEnabled is later set to true. Warning and Error each get
        /// their own console target, both named "ConsoleError.Console[StdErr]".
        /// </summary>
        private bool createNormalConfiguration(XmlElement element)
        {
            m_Debug.IsEnabled = false;
            m_Debug.Target = new ASDebugWindowLogOutputTarget("Debug");

            m_Info.IsEnabled = false;
            m_Info.Target = new ASConsoleLogOutputTarget("ConsoleInfo",ASConsoleLogOutputTarget.ConsoleStream.StdOut);

            m_Warning.IsEnabled = true;
            m_Warning.Target = new ASConsoleLogOutputTarget("ConsoleError",ASConsoleLogOutputTarget.ConsoleStream.StdErr);

            m_Error.IsEnabled = true;
            m_Error.Target = new ASConsoleLogOutputTarget("ConsoleError",ASConsoleLogOutputTarget.ConsoleStream.StdErr);

            m_Fatal.IsEnabled = true;
            var fatalTarget = new ASCompositeOutputTarget("Fatal");
            fatalTarget.AddTarget(m_Error.Target);
            fatalTarget.AddTarget(new ASEventLogOutputTarget("Fatal", "PPS", "Fatal"));
            m_Fatal.Target = fatalTarget;

            return true;
        }

        /// <summary>
        /// Only the text "False", compared ignoring case, disables the category; a missing Enabled
        /// attribute or any other value, such as "no" or "0", leaves it enabled.
        /// </summary>
        protected virtual bool parseEnabledAttribute(XmlNode node)
        {
            bool result = true;

            XmlAttributeCollection attribCollection = node.Attributes;
            if (attribCollection != null)
            {
                XmlNode attrib = attribCollection.GetNamedItem("Enabled");
                if (attrib != null)
                    result = !attrib.Value.Equals("False", StringComparison.CurrentCultureIgnoreCase);
            }

            return result;
        }

        /// <summary>
        /// No children gives null; exactly one child is parsed as a single target, and two or more
        /// become a composite. A single child with an unknown name also yields null.
        /// </summary>
        private ASLogOutputTarget ParseTarget(XmlNode node)
        {
            if (node.ChildNodes.Count == 0)
                return null;

            if (node.ChildNodes.Count > 1)
                return ParseCompositeTarget(node);

            return ParseSingleTarget(node.FirstChild);
        }

        /// <summary>
        /// Children with unrecognised names are skipped, and because the composite keeps one target
        /// per type, two FileTarget children end with only the later file.
        /// </summary>
        private ASCompositeOutputTarget ParseCompositeTarget(XmlNode node)
        {
            var target = new ASCompositeOutputTarget("SomeName");

            var enumerator = node.ChildNodes.GetEnumerator();

            while (enumerator.MoveNext())
            {
                XmlNode currNode = (XmlNode)enumerator.Current;
                ASLogOutputTarget outputTarget = ParseSingleTarget(currNode);
                if (outputTarget != null)
                    target.AddTarget(outputTarget);
            }

            return target;
        }

        /// <summary>
        /// Matches element names exactly and case-sensitively; any other name returns null.
        /// </summary>
        private ASLogOutputTarget ParseSingleTarget(XmlNode node)
        {
            if (node.Name == "ConsoleTarget")
                return ParseConsoleTarget(node);
            if (node.Name == "DebugTarget")
                return ParseDebugTarget(node);
            if (node.Name == "EventLogTarget")
                return ParseEventLogTarget(node);
            else if (node.Name == "FileTarget")
                return ParseFileLogTarget(node);

            return null;
        }

        /// <summary>
        /// When the node or attribute is absent, returns false and leaves value unchanged, so a
        /// caller's initial value serves as the default.
        /// </summary>
        bool ParseAttribute(XmlNode node, string attribName, ref string value)
        {
            if (node == null || node.Attributes == null)
                return false;

            XmlNode attrib = node.Attributes.GetNamedItem(attribName);
            if (attrib == null)
                return false;

            value = attrib.Value;
            return true;
        }

        /// <summary>
        /// Without a ConversionPattern attribute the target keeps the default pattern it got at
        /// construction.
        /// </summary>
        protected virtual bool parseConversionPattern(XmlNode node, ASLogOutputTarget target)
        {
            string conversionPattern = "";

            if (ParseAttribute(node, "ConversionPattern", ref conversionPattern))
            {
                target.ConversionPattern = conversionPattern;
                return true;
            }

            return false;
        }

        /// <summary>
        /// The target starts on standard output; only a Stream attribute equal to "STDERR"
        /// (ignoring case) switches it to standard error, and any other Stream value keeps standard
        /// output.
        /// </summary>
        private ASLogOutputTarget ParseConsoleTarget(XmlNode node)
        {
            var logOutput = new ASConsoleLogOutputTarget("Console", ASConsoleLogOutputTarget.ConsoleStream.StdOut);
            parseConversionPattern(node,logOutput);

            string streamType = "STDIN";
            if (ParseAttribute(node, "Stream", ref streamType))
            {
                if (streamType.Equals("STDERR", StringComparison.CurrentCultureIgnoreCase))
                    logOutput.Stream = ASConsoleLogOutputTarget.ConsoleStream.StdErr;
                else
                    logOutput.Stream = ASConsoleLogOutputTarget.ConsoleStream.StdOut;
            }
            return logOutput;
        }

        private ASLogOutputTarget ParseDebugTarget(XmlNode node)
        {
            var output = new ASDebugWindowLogOutputTarget("Debug");
            parseConversionPattern(node, output);

            return output;
        }

        /// <summary>
        /// Missing ApplicationName or LogName attributes keep the initial values; all parsed event
        /// log targets share instance name "EventLog", so their unique names differ only by those
        /// two attributes.
        /// </summary>
        private ASLogOutputTarget ParseEventLogTarget(XmlNode node)
        {
            string applicationName = "PPS";
            string logName = "DefaultLog";
            ParseAttribute(node, "ApplicationName", ref applicationName);
            ParseAttribute(node, "LogName", ref logName);
            var output = new ASEventLogOutputTarget("EventLog", applicationName, logName);
            parseConversionPattern(node, output);

            return output;
        }

        /// <summary>
        /// Without a FileName attribute the initial file name is used; the size limit is the fixed
        /// one set by the target.
        /// </summary>
        private ASLogOutputTarget ParseFileLogTarget(XmlNode node)
        {
            string logFile = "PPSLog.log";
            ParseAttribute(node, "FileName", ref logFile);
            var output = new ASLogFileLogOutputTarget("LogFile", logFile);
            parseConversionPattern(node, output);

            return output;
        }

        /// <summary>
        /// Each category parser sets the enabled flag, replaces the target from the node's children
        /// and returns true; a category element without children gets a null Target.
        /// </summary>
        protected virtual bool parseDebugNode(XmlNode debugNode)
        {
            m_Debug.IsEnabled = parseEnabledAttribute(debugNode);
            m_Debug.Target = ParseTarget(debugNode);
            return true;
        }

        private bool ParseInfoNode(XmlNode infoNode)
        {
            m_Info.IsEnabled = parseEnabledAttribute(infoNode);
            m_Info.Target = ParseTarget(infoNode);
            return true;
        }

        private bool ParseWarningNode(XmlNode warningNode)
        {
            m_Warning.IsEnabled = parseEnabledAttribute(warningNode);
            m_Warning.Target = ParseTarget(warningNode);
            return true;
        }

        private bool ParseErrorNode(XmlNode errorNode)
        {
            m_Error.IsEnabled = parseEnabledAttribute(errorNode);
            m_Error.Target = ParseTarget(errorNode);
            return true;
        }

        private bool ParseFatalNode(XmlNode fatalNode)
        {
            m_Fatal.IsEnabled = parseEnabledAttribute(fatalNode);
            m_Fatal.Target = ParseTarget(fatalNode);
            return true;
        }
        #endregion
        #endregion
        #region Static Interface

        public static bool ExternallyConfigured
        {
            get { return (externallyConfigured); }
        }

        /// <summary>
        /// The flag is set only after action returns, so if action throws, ExternallyConfigured
        /// keeps its previous value.
        /// </summary>
        public static void ConfigureUsing(Action action)
        {
            action();
            externallyConfigured = true;
        }
        #endregion
        #region XML Handling

        /// <summary>
        /// Each enabled category writes its own appender elements, so a target object shared by
        /// several categories, like the Error composite inside Fatal, is written once per category.
        /// Each enabled category's Target is dereferenced here, and the method stops at the first
        /// failure, leaving appenders already appended in the document.
        /// </summary>
        public virtual bool CreateAppenderConfiguration(XmlDocument document)
        {
            if (m_Info.IsEnabled)
            {
                if (!m_Info.Target.CreateAppenderConfiguration(document))
                    return false;
            }

            if (m_Warning.IsEnabled)
            {
                if (!m_Warning.Target.CreateAppenderConfiguration(document))
                    return false;
            }

            if (m_Error.IsEnabled)
            {
                if (!m_Error.Target.CreateAppenderConfiguration(document))
                    return false;
            }

            if (m_Fatal.IsEnabled)
            {
                if (!m_Fatal.Target.CreateAppenderConfiguration(document))
                    return false;
            }

            if (m_Debug.IsEnabled)
            {
                if (!m_Debug.Target.CreateAppenderConfiguration(document))
                    return false;
            }

            return true;
        }

        /// <summary>
        /// Builds the logger element for type: its level is the single value from GetLogLevel, and
        /// it gets one appender-ref for each distinct appender name of the enabled categories.
        /// </summary>
        protected virtual XmlElement createTypeLevelConfiguration(XmlDocument document, Type type)
        {
            XmlElement loggerElement = document.CreateElement("logger");
            loggerElement.SetAttribute("name", type.FullName);

            loggerElement.AppendChild(CreateLevel(document, GetLogLevel()));

            List<string> appenderNames = new List<string>();

            if (m_Info.IsEnabled)
                appenderNames.AddRange(m_Info.GetAppenderNames());
            if (m_Warning.IsEnabled)
                appenderNames.AddRange(m_Warning.GetAppenderNames());
            if (m_Error.IsEnabled)
                appenderNames.AddRange(m_Error.GetAppenderNames());
            if (m_Fatal.IsEnabled)
                appenderNames.AddRange(m_Fatal.GetAppenderNames());
            if (m_Debug.IsEnabled)
                appenderNames.AddRange(m_Debug.GetAppenderNames());

            // Removes later duplicates while keeping first occurrences in order: [A, B, A, C, B]
            // becomes [A, B, C]. j only advances when nothing is removed, because RemoveAt shifts
            // the next item into position j.
            for (int i = 0; i < appenderNames.Count;i++)
            {
                string searchTerm = appenderNames[i];
                for (int j = i + 1; j < appenderNames.Count;)
                {
                    if (appenderNames[j] == searchTerm)
                        appenderNames.RemoveAt(j);
                    else
                        j++;
                }
            }

            if (appenderNames.Count > 0)
            {
                foreach (string appenderName in appenderNames)
                {
                    if (!CreateAppenderRef(document, loggerElement, appenderName))
                        return null;
                }
            }

            return loggerElement;
        }

        protected virtual XmlElement CreateLevel(XmlDocument doc, string level)
        {
            XmlElement levelElement = doc.CreateElement("level");
            levelElement.SetAttribute("value", level);
            return levelElement;
        }

        private bool CreateAppenderRef(XmlDocument doc, XmlElement element, string refName)
        {
            XmlElement appenderRef = doc.CreateElement("appender-ref");
            appenderRef.SetAttribute("ref", refName);
            element.AppendChild(appenderRef);
            return true;
        }

        /// <summary>
        /// Appenders are written before the logger that refers to them, and both go under the
        /// document's root element, so the document must already have one.
        /// </summary>
        public bool SetTypeConfiguration(XmlDocument document, Type type)
        {
            if (!CreateAppenderConfiguration(document))
                return false;

            XmlElement element = createTypeLevelConfiguration(document, type);
            if (element == null)
                return false;

            document.DocumentElement.AppendChild(element);

            return true;
        }

        #endregion
    }
}
