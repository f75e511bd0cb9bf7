/*
 * Bundles the user and report type for one error report, so both can pass to a worker thread as
 * one object.
 */
using ASInterfaces.UserInterfaces;

namespace FlightPlanningSystem.ErrorReport
{
    public class ErrorReportDataObject
    {
        public ErrorReportDataObject(IUser user, ErrorReportType reportType)
        {
            User = user;
            ReportType = reportType;
        }

        public IUser User { get; set; }

        public ErrorReportType ReportType { get; set; }
    }
}
