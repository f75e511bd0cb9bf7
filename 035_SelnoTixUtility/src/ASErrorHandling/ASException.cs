/*
 * Base of the ASException hierarchy. Constructing one with a severity logs it immediately through
 * ASLogManager, even if it is never thrown. It also records the full name of the sender's assembly
 * as ProgramName.
 */
using System;
using System.Reflection;

namespace SelnoTix.Utility.ASErrorHandling
{

	[ Serializable]
	public abstract class ASException : ASExceptionBase
	{

		private string _AssemblyName = string.Empty;

		protected ASException() { }

		/// <summary>
		/// Empty strings are passed for user and machine; the base class fills both from the
		/// environment.
		/// </summary>
		protected ASException(SeverityLevel severityLevel, string message, Exception innerException = null, object sender = null) : base(severityLevel, message, innerException, "", "")
		{
			if (sender != null)
			{
				_AssemblyName = Assembly.GetAssembly(sender.GetType()).FullName;
			}

			// Logging runs at the end of this constructor, before any derived constructor body, so
			// fields that derived types set later are not yet set when this is logged.
			ASLogManager.Instance.LogException(this);
		}

		public string ProgramName
		{
			get { return _AssemblyName; }
		}

		protected string getAssemblyName()
		{
			return _AssemblyName;
		}

		/// <summary>
		/// Lets derived types record a sender after the parameterless constructor; a null sender
		/// leaves the current name unchanged.
		/// </summary>
		protected void setAssemblyName(object sender)
		{
			if (sender != null)
				_AssemblyName = Assembly.GetAssembly(sender.GetType()).FullName;
		}
	}
}
