/*
 * Carries an exception to event handlers, exposing it read-only through IgnoredException; the
 * reference is stored as given at construction, null included.
 */
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.ManagerEvents;
using System;

namespace SelnoTix.Domain.ASMediator.Managers.ManagerEvents
{
	public class MIgnoredDataLoadExceptionEventArgs : IMIgnoredDataLoadExceptionEventArgs
	{
		private Exception m_exception;


		public MIgnoredDataLoadExceptionEventArgs(Exception ex)
			=> m_exception = ex;


		#region IMIgnoredDataLoadExceptionEventArgs

		public Exception IgnoredException
			=> m_exception;

		#endregion
	}
}
