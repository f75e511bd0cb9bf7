/*
 * A single shared manager caches one ASLog per type name and converts severity names and
 * SeverityLevel values into log4net levels. GetRemoteLogger locks the cache and, on a miss, builds
 * an entry through ASRemoteLogCreator. The creator calls back into the static GetRemoteLog here,
 * which makes the ASRemoteLog. The key is only the type's short name, so the user, PPS and
 * application names of the first request stay with that entry. Later requests with other names, or
 * for same-named types in other namespaces, get that first logger.
 */
using System;
using System.Collections.Generic;
using log4net;
using log4net.Core;
using log4net.Repository.Hierarchy;
using log4net.Config;
using log4net.Layout;
using log4net.Appender;
using log4net.Util;
using SelnoTix.Domain.RemoteLogging.Log;
using ASRemoteLogging.Configuration;
using System.Xml.Serialization;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Domain.RemoteLogging.Manager
{
    public class ASRemoteLogManager
    {
        /// <summary>
        /// Created when the class is initialised; with the constructor private, this is the only
        /// instance.
        /// </summary>
        private static readonly ASRemoteLogManager s_Instance = new ASRemoteLogManager();
        /// <summary>
        /// Keyed by Type.Name and read or written only while holding m_LoggersLock.
        /// </summary>
        private readonly Dictionary<string, ASLog> m_RemoteLoggers;
        private readonly ASRemoteLogCreator m_LogCreator;

        private const string DEBUG_LOG_PATTERN = "%d [%t] %-5p %m%n";
        private const string FILE_LOG_PATTERN = "%date{dd-MM-yy HH:mm:ss} %-5level %logger [%thread] - %message%newline";

        public static ASRemoteLogManager Instance
        {
            get { return s_Instance; }
        }

        private readonly object m_LoggersLock = new object();

        private ASRemoteLogManager()
        {
            // The creator is built without a configuration.
            m_LogCreator = new ASRemoteLogCreator(null);

            m_RemoteLoggers = new Dictionary<string, ASLog>();
        }

        /// <summary>
        /// Provides a conversion from a string based severity level to the log4net based counterpart
        /// </summary>
        /// <param name="level"> A severity level string </param>
        /// <returns> A log4net level </returns>
        public static Level StringToLevel(string level)
        {
            // Matching ignores case under the invariant culture, so "WARNING" gives Level.Warn.
            // Null, empty or unrecognised text falls through to Level.All.
            if (!string.IsNullOrEmpty(level))
            {
                if (level.Equals("Debug", StringComparison.InvariantCultureIgnoreCase) ||
                    level.Equals("Debugging", StringComparison.InvariantCultureIgnoreCase))
                {
                    return Level.Debug;
                }
                if (level.Equals("Info", StringComparison.InvariantCultureIgnoreCase) ||
                    level.Equals("Information", StringComparison.InvariantCultureIgnoreCase))
                {
                    return Level.Info;
                }
                if (level.Equals("Warn", StringComparison.InvariantCultureIgnoreCase) ||
                    level.Equals("Warning", StringComparison.InvariantCultureIgnoreCase))
                {
                    return Level.Warn;
                }
                if (level.Equals("Err", StringComparison.InvariantCultureIgnoreCase) ||
                    level.Equals("Error", StringComparison.InvariantCultureIgnoreCase))
                {
                    return Level.Error;
                }
                if (level.Equals("Fatal", StringComparison.InvariantCultureIgnoreCase) ||
                    level.Equals("FatalError", StringComparison.InvariantCultureIgnoreCase))
                {
                    // Both fatal spellings map to Level.Critical, whereas ToLog4NetLevel maps
                    // SeverityLevel.Fatal to Level.Fatal and SeverityLevel.Error to
                    // Level.Critical.
                    return Level.Critical;
                }
            }
            return Level.All;
        }


        public ASLog GetRemoteLogger(Type type, string userName, string ppsName, string appName)
        {
            var key = type.Name;

            lock (m_LoggersLock)
            {
                // The lookup and the insert happen under one lock, so two threads asking for the
                // same type cannot both add it; a second Add would throw ArgumentException.
                if (!m_RemoteLoggers.ContainsKey(key))
                {
                    // Creation runs while the lock is held, so a slow creator delays every other
                    // caller. If creation throws, nothing is cached and the next call tries again.
                    ASLog log = CreateRemoteLog(type, userName, ppsName, appName);
                    m_RemoteLoggers.Add(key, log);

                }

              return m_RemoteLoggers[key];
            }
        }

        /// <summary>
        /// Protected virtual-free seam that passes straight through to the creator.
        /// </summary>
        protected ASLog CreateRemoteLog(Type type, string userName, string ppsName, string appName)
        {
            return m_LogCreator.CreateRemoteLog(type, userName, ppsName, appName);
        }

        /// <summary>
        /// Static and uncached: each call builds a new ASRemoteLog, and caching happens only in
        /// GetRemoteLogger.
        /// </summary>
        public static log4net.ILog GetRemoteLog(Type classType, string userName, string ppsName, string appName)
        {
            ASRemoteLog remoteLogger = new ASRemoteLog(classType, userName, ppsName, appName);
            return remoteLogger;
        }


        public Level ToLog4NetLevel(SeverityLevel level)
        {
            switch (level)
            {
                case SeverityLevel.Fatal:
                    return Level.Fatal;
                case SeverityLevel.Error:
                    return Level.Critical;
                case SeverityLevel.Warning:
                    return Level.Warn;
                case SeverityLevel.Information:
                    return Level.Info;
                case SeverityLevel.Debug:
                    return Level.Debug;
                default:
                    // Any value outside the five listed, such as an integer cast to SeverityLevel,
                    // throws ArgumentException with no message.
                    throw new ArgumentException();
            }
        }
    }
}
