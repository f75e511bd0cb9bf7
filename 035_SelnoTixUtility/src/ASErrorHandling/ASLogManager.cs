using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Reflection;
using System.Runtime.CompilerServices;
using SelnoTix.Utility.ASErrorHandling.Log;
using SelnoTix.Utility.ASErrorHandling.Log.Log_Configuration;
using SelnoTix.Utility.ASErrorHandling.Log.Log_Creator;
using log4net;
using log4net.Appender;
using log4net.Core;
using log4net.Layout;
using log4net.Repository.Hierarchy;

namespace SelnoTix.Utility.ASErrorHandling
{
	/// <summary>
	/// Process-wide singleton; loggers are cached by name for the process lifetime and never
	/// removed.
	/// </summary>
	public class ASLogManager
	{

		#region Constants

		private const string FILE_LOG_PATTERN = "%date{dd-MM-yy HH:mm:ss} %-5level %logger [%thread] - %message%newline";
		private const string DEBUG_LOG_PATTERN = "%d [%t] %-5p %m%n";

		#endregion

		#region Members

		/// <summary>
		/// Created by the static initializer, so the constructor runs when the type is first used.
		/// </summary>
		private static ASLogManager instance = new ASLogManager();

		private readonly Dictionary<string, ASLog> loggers;

		private readonly ASLogCreator m_LogCreator;

		#endregion

		#region Properties

		/// <summary>
		/// Gets the singleton instance of ASLogManager
		/// </summary>
		public static ASLogManager Instance
		{
			get { return instance; }
		}

		#endregion

		/// <summary>
		/// logs a big Information-level output about the detailed call order about the current stack-trace
		/// Used especially for debugging !
		/// </summary>
		/// <param name="prefix"></param>
		/// <param name="suffix"></param>
		public void InfoTrace(string prefix = "TRACING" , string suffix = "END TRACE")
		{
			// The gate checks the ASLogManager logger's level, while LogTrace writes to the caller
			// type's logger, whose level can differ.
			var logger = Instance.GetLogger(typeof(ASLogManager));
			if (!logger.isInfoEnabled)
				return;
			else
				LogTrace(prefix, suffix , SeverityLevel.Information);
		}

		/// <summary>
		/// logs a big debug-level output about the detailed call order about the current stack-trace
		/// Used especially for debugging !
		/// </summary>
		/// <param name="prefix"></param>
		/// <param name="suffix"></param>
		public void DebugTrace(string prefix = "TRACING" , string suffix = "END TRACE")
		{
			var logger = Instance.GetLogger(typeof(ASLogManager));
			if (!logger.isDebugEnabled)
				return;
			else
				LogTrace(prefix, suffix, SeverityLevel.Debug);
		}


		/// <summary>
		/// This bad boy is for debugging purposes, it rips the current stack trace using a StackTrace class.  Currently, it starts with the
		/// printTrace function and moves backwards up the stack to try and provide the source of the call.  There are 3 different paths of
		/// execution.  
		/// It first tries to see if another managed function called it.
		/// It then tries to see if a non-managed function called it.
		/// It then tries to see if an anonymous method (function pointer) called it.
		/// </summary>
		private void LogTrace(string prefix , string suffix, SeverityLevel severity)
		{
			try
			{
				// Frame 0 is LogTrace, 1 is InfoTrace or DebugTrace, 2 the method that asked for
				// the trace and 3 its caller; this holds only while both wrappers call LogTrace
				// directly.
				var stackTrace = new System.Diagnostics.StackTrace(true);

				// get the function that called us
				// get file name and line number for printing actual in-code line number
				StackFrame stackFrame = stackTrace.GetFrame(2);
				// With fewer than four frames GetFrame(3) returns null, and the resulting
				// exception is handled by the catch below.
				MethodBase currentMethod = stackFrame.GetMethod();
				// A null DeclaringType makes GetLogger throw; the catch then logs that instead of
				// a trace.
				Type callingType = currentMethod.DeclaringType;

				// get function before that so we can see the call hierarchy
				StackFrame callingStackFrame = stackTrace.GetFrame(3);

				// get logger (logs are categorized/differentiated by type rather than namespace-path )
				ASLog logger = Instance.GetLogger(callingType);

				// check if we were called by managed code
				if (StackFrameIsManagedCode(callingStackFrame))
				{
					var fileName = callingStackFrame.GetFileName();
					var lineNumber = callingStackFrame.GetFileLineNumber();

					// Every branch reports frame 2's type and method; only file, line or assembly
					// come from the frame that was found.
					logger.Log(severity,string.Format("{0} - DIRECT CALL: {1}.{2} FROM FILE: {3} LINE: {4} : {5}", prefix,  callingType, currentMethod, fileName, lineNumber, suffix));

					return;
				}

				// we were called via unmanaged code, try and find the managed code it was called by
				var callWrapperStackFrame = GetClosestManagedCodeFrame(stackTrace);
				// Found by searching from frame 3 upward for the first frame with line
				// information.
				if (callWrapperStackFrame != null)
				{
					var fileName = callWrapperStackFrame.GetFileName();
					var lineNumber = callWrapperStackFrame.GetFileLineNumber();

					logger.Log(severity, string.Format("{0} - CALL VIA UNMANAGED CODE: {1}.{2} VIA FILE: {3} LINE: {4} : {5}", prefix ,callingType, currentMethod, fileName, lineNumber, suffix));

					return;
				}

				// check to see if the function is an anonymous method
				// we cant trace this anymore, anonymous methods are faceless, so just say so
				var isAnonymousMethod = StackFrameIsAnonymousMethod(stackFrame);
				// Reached only when no frame from 3 on has line information.
				if (isAnonymousMethod)
				{

					// record file and line number of anonymous method creation, for debugging
					var fileName = stackFrame.GetFileName();
					var lineNumber = stackFrame.GetFileLineNumber();

					logger.Log(severity, string.Format("{0} - ANONYMOUS METHOD CREATED. SOURCE: {1}.{2} : {3}" , prefix , callingType, currentMethod, suffix));

					return;
				}

				// if we call it directly from an unmanaged library, or a reflected call, well, its just not going to happen.
				// Look for frames pointing to no files.  Start at 2, as we want to skip this frame and the last printTrace frame.
				var unmanagedFrame = GetClosestNonNativeFrame(stackTrace);
				// First frame from 2 on outside the assembly that defines Module; frame 2
				// qualifies unless the caller lives in that assembly.
				if (unmanagedFrame != null)
				{
					MethodBase unmanagedCallingMethod = unmanagedFrame.GetMethod();

					Assembly assembly = unmanagedCallingMethod.DeclaringType.Assembly;

					logger.Log(severity, string.Format("{0} - CALL FROM UNMANAGED ASSEMBLY: {1}.{2} FROM ASSEMBLY: {3} METHOD: {4} : {5}", prefix , callingType, currentMethod, assembly.FullName, unmanagedCallingMethod.Name, suffix));

					return;
				}

				// Reached only when every frame from 2 on belongs to the assembly that defines
				// Module.
				logger.Log(severity,string.Format("{0} - UNKNOWN EXTERNAL SOURCE: {1}.{2} : {3}" , prefix , callingType, currentMethod, suffix));

			}
			catch (Exception ex)
			{
				// Be careful, better not to oversee exceptions here
			    var logger = Instance.GetLogger(typeof(ASLogManager));
                // Failures while tracing are logged, not rethrown, so a trace call does not
                // propagate exceptions to its caller.
                logger.CriticalError(prefix + " - DebugTrace encountered an exception: " + ex.Message + " : " + suffix, ex);
			}
		}

		/// <summary>
		/// From a given stack trace, find the frame closest to here that points to actual source code
		/// </summary>
		/// <param name="stacktrace"></param>
		/// <returns></returns>
		private StackFrame GetClosestManagedCodeFrame(StackTrace stacktrace)
		{
			// Index 3 skips LogTrace, the trace wrapper and the traced method, starting at that
			// method's caller.
			var startFrameIndex = 3;
			var frameCount = stacktrace.FrameCount;

			for (var frameIndex = startFrameIndex; frameIndex < frameCount; frameIndex++)
			{
				StackFrame stackFrame = stacktrace.GetFrame(frameIndex);
				if (StackFrameIsManagedCode(stackFrame)) return stackFrame;
			}

			return null;
		}

		/// <summary>
		/// From a given stack trace, find the frame closest to here that is called by unmanaged code
		/// </summary>
		/// <param name="stacktrace"></param>
		/// <returns></returns>
		private StackFrame GetClosestNonNativeFrame(StackTrace stacktrace)
		{
			// Skip(2) drops LogTrace and the trace wrapper.
			foreach (StackFrame frame in stacktrace.GetFrames().Skip(2).ToList())
			{
				var frameCallingMethod = frame.GetMethod();
				var callingType = frameCallingMethod.DeclaringType;
				var callingAssembly = callingType.Assembly;

				// Frames from the assembly that defines Module are passed over.
				var libraryOfStackTracer = Assembly.GetAssembly(typeof(Module));

				if (callingAssembly == libraryOfStackTracer)
				{
					// Lets keep going down the stack for another frame.
					continue;
				}

				// We have found a stack frame that is pointing to a method in a DLL that doesnt have debug infos - the Stacktracer class (which is actually compiled into another library, and the native call library
				return frame;
			}

			return null;
		}

		/// <summary>
		/// Determines if the input stackframe was called from managed code
		/// </summary>
		/// <param name="stackFrame"></param>
		/// <returns></returns>
		private bool StackFrameIsManagedCode(StackFrame stackFrame)
		{
			// StackTrace(true) yields line number 0 when no symbol information is available for
			// the frame.
			var result = stackFrame.GetFileLineNumber() > 0;
			return result;
		}

		/// <summary>
		/// Determines if the input method is an anonymous method
		/// </summary>
		/// <param name="stackFrame"></param>
		/// <returns></returns>
		private bool StackFrameIsAnonymousMethod(StackFrame stackFrame)
		{
			var callingMethod = stackFrame.GetMethod();

			// false excludes inherited attributes; only attributes on the method itself count.
			var attributes = callingMethod.GetCustomAttributes(false);

			var anonymousMethodAttribute = attributes.Where(x => x is CompilerGeneratedAttribute);

			if (anonymousMethodAttribute != null && anonymousMethodAttribute.Any())
			{
				return true;
			}

			return false;
		}

		private readonly object loggersLock = new object();

		private ASLogManager()
		{
			// ExternallyConfigured is captured once here; loggers created later follow the value
			// it had at this point.
			m_LogCreator = new ASLogCreator(null, ASLogConfiguration.ExternallyConfigured);
			loggers = new Dictionary<string, ASLog>();
		}

		internal void LogException(ASException exception)
		{
			// Keyed by the exception's simple type name, so each exception class logs under its
			// own logger name.
			var logger = this.GetLogger(exception.GetType());

			// Fatal and Error log at their own levels, Information and Warning are written as a
			// warning, and Debug exceptions are not logged here.
			if (exception.SeverityLevel == SeverityLevel.Fatal)
			{
				logger.FatalError("Exception occurred", exception);
			}
			else if (exception.SeverityLevel == SeverityLevel.Error)
			{
				logger.CriticalError("Exception occurred", exception);
			}
			else if (exception.SeverityLevel == SeverityLevel.Information || exception.SeverityLevel == SeverityLevel.Warning)
			{

				logger.Warning("Exception occurred", exception);

			}

		}

		public void UseFileLog(string filePath, string level = "All", string conversionPattern = FILE_LOG_PATTERN)
		{
			// Returns without any signal when logging is configured externally.
			if (ASLogConfiguration.ExternallyConfigured) return;

			var convertedLevel = StringToLevel(level);
			this.ConfigureFileAppender(filePath, convertedLevel, conversionPattern);
		}

		/// <summary>
		/// Uses File, Appender  with a rolling log file
		/// </summary>
		/// <param name="filePath">Path of the logged file</param>
		/// <param name="level">Log level</param>
		public void UseFileLog(string filePath, Level level )
		{
			if (ASLogConfiguration.ExternallyConfigured) return;

			this.ConfigureFileAppender(filePath, level, FILE_LOG_PATTERN);
		}

		/// <summary>
		/// Matching ignores case; null, empty or unrecognized text yields Level.All, e.g. "verbose"
		/// logs everything. Fatal and FatalError map to Critical, which lies between Error and
		/// Fatal.
		/// </summary>
		public static Level StringToLevel(string level)
		{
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
					return Level.Critical;
				}
			}

			return Level.All;
		}

		/// <summary>
		/// Configures log4net appender as RollingFileAppender
		/// </summary>
		private void ConfigureFileAppender(string filePath, Level level, string conversionPattern = FILE_LOG_PATTERN)
		{
			// local scope because of the unknown instance naming convention introduced by using Hierarchy.Hierarchy hierarchy =  .... which was set as hierahrch
			var root = (Hierarchy)LogManager.GetRepository();

			// Each call adds one more appender to the root; earlier ones stay attached, so
			// repeated calls add outputs rather than replace them.
			root.Root.AddAppender(ConfigureRollingFileAppender(filePath, level, conversionPattern: conversionPattern));

			// Marks the repository configured so log4net does not treat it as unconfigured.
			root.Configured = true;
		}

		/// <summary>
		/// Creates log4net RollingFileAppender according to the given parameters
		/// </summary>
		internal static RollingFileAppender ConfigureRollingFileAppender(string filePath, Level level,string name = "", string conversionPattern = FILE_LOG_PATTERN)
		{
			var rollingAppender = new RollingFileAppender();

			rollingAppender.AppendToFile = true;
			rollingAppender.File = filePath;
			rollingAppender.Threshold = level;
			rollingAppender.RollingStyle = RollingFileAppender.RollingMode.Size;
			// Rolls at 10,000,000 bytes and keeps 7 backups, so one path uses at most 8 files,
			// about 80 MB.
			rollingAppender.MaxFileSize = 10000000;
			rollingAppender.MaxSizeRollBackups = 7;
			rollingAppender.Name = name;

			PatternLayout patternLayout = new PatternLayout();
			patternLayout.ConversionPattern = conversionPattern;
			// Layout and appender both need ActivateOptions after their properties are set, or the
			// settings are not applied.
			patternLayout.ActivateOptions();

			rollingAppender.Layout = patternLayout;
			rollingAppender.ActivateOptions();

			return rollingAppender;
		}

		/// <summary>
		/// Gets a log4net logger based on a specific type
		/// </summary>
		/// <param name="type">class that uses the logger</param>
		/// <returns>A log4net logger with the name of the type</returns>
		public ASLog GetLogger(Type type )
		{
			return GetLogger(type , null);
		}

		private ASLog GetLogger(Type type , ASLogConfiguration configuration )
		{

			// The key is the simple type name, shared with the string overload: same-named types
			// in different namespaces, or a loggerName equal to a type name, get whichever logger
			// was cached first.
			string loggerName = type.Name;
			lock (loggersLock)
			{
				if ( !this.loggers.ContainsKey( loggerName ) )
				{
					ASLog logger = CreateLog( type, configuration);
					this.loggers.Add( loggerName, logger );
				}
				return this.loggers[loggerName];
			}
		}

		/// <summary>
		/// Gets a log4net-Logger for a specific Logger-Name and Filename
		/// </summary>
		/// <param name="loggerName"></param>
		/// <param name="logfileName"></param>
		public ASLog GetLogger(string loggerName, string logfileName)
		{
			lock (loggersLock)
			{
				// If the name is already cached, logfileName is ignored and the existing logger is
				// returned.
				if (!this.loggers.ContainsKey(loggerName))
				{
					ASLog logger = m_LogCreator.CreateLog(loggerName, logfileName);
					this.loggers.Add(loggerName, logger);
				}
				return this.loggers[loggerName];
			}
		}

		/// <summary>
		/// Creates log4net logger based on a specific type and log configuration
		/// </summary>
		/// <param name="type">The class that uses the logger</param>
		/// <param name="configuration">Logging config</param>
		public ASLog CreateLog(Type type, ASLogConfiguration configuration)
		{
			// Bypasses the cache, so each call returns a new ASLog wrapper.
			return this.m_LogCreator.CreateLog(type, configuration);
		}

		public void FlushBuffers()
		{
			var h = LogManager.GetRepository();
			// Only appenders deriving from BufferingAppenderSkeleton are flushed.
			foreach (var a in h.GetAppenders().OfType<BufferingAppenderSkeleton>()) { a.Flush(); }
		}
	}
}
