/*
 * Exception base that records when and where it was created: a UTC timestamp, the machine name,
 * the current Windows user and a severity. Severity defaults to Error when the parameterless
 * constructor is used.
 */
using System;
using System.Runtime.InteropServices;
using System.Security.Principal;

namespace SelnoTix.Utility.ASErrorHandling
{

	[Serializable]
	[ClassInterface(ClassInterfaceType.None)]
	public abstract class ASExceptionBase : Exception
	{

		#region -- Instance Member Variables --

		/// <summary>
		/// Taken when the object is constructed, not when it is thrown.
		/// </summary>
		private DateTime _CreatedDate = DateTime.UtcNow;

		private string _ComputerName = string.Empty;

		private string _ComputerUser = string.Empty;

		private SeverityLevel _Severity = SeverityLevel.Error;

		#endregion

		protected ASExceptionBase()
		{
			// WindowsIdentity ties this constructor to Windows.
			_ComputerUser = WindowsIdentity.GetCurrent().Name;
			_ComputerName = Environment.MachineName;
		}

		public ASExceptionBase(SeverityLevel severity, string message = "", Exception innerException = null, string computerUser = "", string computerName = "") : base(message, innerException)
		{
			_ComputerUser = WindowsIdentity.GetCurrent().Name;
			_ComputerName = Environment.MachineName;

			_Severity = severity;
		}

		/// <summary>
		/// Setting this after construction does not change how ASException already logged the
		/// instance, because that logging happened inside the constructor.
		/// </summary>
		public SeverityLevel SeverityLevel
		{
			get { return _Severity; }
			set { _Severity = value; }
		}

		public DateTime CreatedDate
		{
			get { return _CreatedDate; }
		}

		public string ComputerName
		{
			get { return _ComputerName; }
		}

		public string ComputerUser
		{
			get { return _ComputerUser; }
		}
	}
}
