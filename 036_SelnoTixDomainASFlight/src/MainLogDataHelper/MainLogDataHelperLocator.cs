/*
 * Global settable slot for the IMainLogDataHelper; it is null until assigned.
 */
namespace SelnoTix.Domain.ASFlight.MainLogDataHelper
{
    public static class MainLogDataHelperLocator
    {
        public static IMainLogDataHelper MainLogDataHelper { get; set; }
    }
}
