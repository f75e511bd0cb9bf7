/*
 * Builds ASLog wrappers over log4net loggers in two ways. One is by class type, optionally
 * applying a per-type XML configuration produced by ASLogConfiguration. The other is by logger
 * name, attaching a dedicated rolling file appender. ASLogManager calls both and caches the
 * results by name.
 */
using System;
using System.IO;
using System.Xml;

using SelnoTix.Utility.ASErrorHandling.Log.Log_Configuration;
using log4net;
using log4net.Config;
using log4net.Core;
using log4net.Repository.Hierarchy;

namespace SelnoTix.Utility.ASErrorHandling.Log.Log_Creator
{

	public class ASLogCreator
	{
		/// <summary>
		/// When true, the per-type XML configuration step is skipped entirely, and loggers use
		/// whatever log4net was already configured with.
		/// </summary>
		private readonly bool externallyConfigured;

		private ASLogConfiguration m_Configuration;

		public ASLogCreator(ASLogConfiguration configuration = null, bool externallyConfigured = false)
		{
			this.externallyConfigured = externallyConfigured;
			this.m_Configuration = configuration;
		}

		/// <summary>
		/// Creates a log4net logger instance
		/// </summary>
		/// <param name="classType">The class that will be associated with the returned logger</param>
		/// <param name="configuration">Optional log creation config</param>
		public ASLog CreateLog(Type classType, ASLogConfiguration configuration = null)
		{
			// Interfaces and value types such as structs and enums are rejected with a plain
			// Exception.
			if (!classType.IsClass)
			{
				throw new Exception($"Illegal class type {classType.Name} specified for log creation.");
			}

			// Precedence is: the argument, then the stored configuration, then a fresh default.
			if (configuration == null)
			{
				if (this.m_Configuration == null)
				{
					configuration = new ASLogConfiguration();
				}
				else
				{
					configuration = this.m_Configuration;
				}
			}

			// The chosen configuration is stored, so later calls without an argument reuse it.
			this.m_Configuration = configuration;
			try
			{
				var xmlDoc = createEmptyXMLConfiguration(classType);

				// SetTypeConfiguration fills the empty document. Only when it returns true is the
				// document applied to log4net.
				if (!externallyConfigured && configuration.SetTypeConfiguration(xmlDoc, classType))
				{
					XmlConfigurator.Configure(xmlDoc.DocumentElement);
				}

				return new ASLog(log4net.LogManager.GetLogger(classType));
			}
			catch (Exception)
			{
				throw;
			}
		}

		/// <summary>
		/// Virtual so subclasses can seed the document; the base returns just an empty log4net root
		/// element.
		/// </summary>
		protected virtual XmlDocument createEmptyXMLConfiguration(Type type)
		{
			var xmlDoc = new XmlDocument();
			xmlDoc.LoadXml("<log4net></log4net>");
			return xmlDoc;
		}

		/// <summary>
		/// Creates a rolling-File-Logger and attaches it to the FileAppender of Log4Net
		/// </summary>
		/// <param name="loggerName"></param>
		/// <param name="logfileName"></param>
		internal ASLog CreateLog(string loggerName, string logfileName)
		{
			var logger = (Logger)LogManager.GetRepository().GetLogger(loggerName);

			// A logger that already has appenders is reused as is. A later call with a different
			// file name therefore still writes to the first file.
			if (logger.Appenders.Count > 0) return new ASLog(LogManager.GetLogger(loggerName));

			// Keeps this logger's messages out of the root logger's appenders.
			logger.Additivity = false;

			// A bare file name has an empty directory part, so nothing is created and the file
			// goes into the current directory.
			var dirName = Path.GetDirectoryName(logfileName);
			if (!string.IsNullOrEmpty(dirName) && !Directory.Exists(dirName))
				Directory.CreateDirectory(dirName);

			// Threshold All, named after the logger, rolling by size as ASLogManager sets it up
			// (10000000 bytes, 7 backups).
			var appender =
				ASLogManager.ConfigureRollingFileAppender(logfileName, Level.All, loggerName);

			logger.AddAppender(appender);

			return new ASLog(LogManager.GetLogger(loggerName));

		}
	}

}
