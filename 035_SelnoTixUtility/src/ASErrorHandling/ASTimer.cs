/*
 * Measures the wall-clock time of an operation from construction until Dispose, meant to be used
 * in a using block. PrintInterMediatePoint logs the time elapsed so far without resetting the
 * start. Every line is written through IASLog.Debug, so nothing appears when debug logging is off.
 */
using System;
using SelnoTix.Utility.ASErrorHandling.Log;

namespace SelnoTix.Utility.ASErrorHandling
{
	public class ASTimer: IASTimer, IDisposable
	{
		private IASLog m_log;
		private DateTime m_startTime;
		private string m_operationName;

		public ASTimer(IASLog log , string operationName)
		{
			m_log = log;
			m_operationName = operationName;
			Start();
		}

		private void Start()
		{
			m_startTime = DateTime.Now;
		}

		public void PrintInterMediatePoint(string label = null)
		{
			// Example: started at 10:00:00.000 and called at 10:00:01.250, this gives 1250.
			var timeSpan = (DateTime.Now - m_startTime).TotalMilliseconds;
			var logString = label == null ?
				$"Intermediate point of operation: {m_operationName}, elapsed: {timeSpan} ms" :
				$"Intermediate point '{label}' of operation: {m_operationName}, elapsed: {timeSpan} ms";

			m_log.Debug(logString);
		}

		/// <summary>
		/// Each call logs again; the start time is never reset.
		/// </summary>
		public void Dispose()
		{
			var timeSpan = (DateTime.Now - m_startTime).TotalMilliseconds;
			var logString = $"Operation {m_operationName} took {timeSpan} ms"; 

			m_log.Debug(logString);
		}
	}
}
