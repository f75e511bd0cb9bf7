/*
 * Holds one error message: its severity, text, an identifier, a sender id and a UTC time fixed
 * when the object is created. RaiseMessageHandledEvent notifies subscribers that the message has
 * been dealt with.
 */
using log4net.Core;
using log4net.Repository.Hierarchy;
using System;
using System.Runtime.CompilerServices;
using System.Security.Principal;

namespace SelnoTix.Utility.ASErrorHandling
{
	public class ASErrorMessage
	{

		public event EventHandler MessageHandledEvent;

		/// <summary>
		/// Set once at construction and never changed, so ErrorTime is the creation time.
		/// </summary>
		private readonly DateTime m_ErrorTime = DateTime.UtcNow;

		private SeverityLevel mSeverityLevel;

		public SeverityLevel SeverityLevel
		{
			get { return mSeverityLevel; }
			set { mSeverityLevel = value; }
		}

		private string errorString;

		public string ErrorString
		{
			get { return errorString; }
			set { errorString = value; }
		}

		private Guid m_ident;

		public Guid InfoErrorIdent
		{
			get { return m_ident; }
			set { m_ident = value; }
		}

		public DateTime ErrorTime
		{
			get { return m_ErrorTime; }
		}

		public Guid SenderId { get; set; }

		public void RaiseMessageHandledEvent()
		{
			// Passes null as the event args; if no handler is subscribed, nothing happens.
			MessageHandledEvent?.Invoke(this, null);
		}
	}
}
