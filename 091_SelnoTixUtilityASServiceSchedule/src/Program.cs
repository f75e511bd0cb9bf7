using System.ServiceProcess;

namespace SelnoTix.Utility.ASServiceScheduler
{
    /// <summary>
    /// Service start: the arguments are the service name, the helper exe and, optionally, the stop file the helper
    /// watches, e.g. mono-service SelnoTixUtilityASServiceSchedule.exe MyJob /opt/job/helper /opt/job/job.stop
    /// </summary>
    static class Program
    {
        static void Main(string[] args)
        {
            ServiceBase.Run(new ASServiceScheduler(args[0], args[1], args.Length > 2 ? args[2] : null));
        }
    }
}
