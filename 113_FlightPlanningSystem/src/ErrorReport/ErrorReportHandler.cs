/*
 * Builds and sends an error report on a background thread, then raises ErrorHandlingDoneEvent with
 * the text "Done" from that same thread.
 */
using System.Threading;

namespace FlightPlanningSystem.ErrorReport
{
    public class ErrorReportHandler
    {
        public delegate void ErrorHandlingDoneDelegate(string args);

        public event ErrorHandlingDoneDelegate ErrorHandlingDoneEvent;

        public void HandleErrorReport(ErrorReportDataObject errorReportData)
        {
            // The thread takes the name of this method, HandleErrorReport; as a background thread
            // it won't keep the process alive.
            new Thread(CreateAndSendErrorReport) { IsBackground = true, Name = System.Reflection.MethodInfo.GetCurrentMethod().Name }
                .Start(errorReportData);
        }

        private void CreateAndSendErrorReport(object obj)
        {
            ErrorReportDataObject errorReportData = (ErrorReportDataObject)obj;

            ErrorReportHelper.CreateErrorReportFileAndSendReport(errorReportData.User, errorReportData.ReportType);

            // Subscribers run on the worker thread, not on the caller's.
            if (ErrorHandlingDoneEvent != null)
            {
                ErrorHandlingDoneEvent("Done");
            }
        }
    }
}
