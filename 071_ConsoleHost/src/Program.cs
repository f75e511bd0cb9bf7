/*
 * Hosts the CallUIService service on a named pipe whose address ends in the current user's name,
 * serves it until a key is pressed, then shuts it down. Failures are printed to the console, not
 * rethrown.
 */
using SelnoTix.GarneRixUIWrapperService;
using System;
using System.ServiceModel;

namespace ConsoleHost
{
    class Program
    {
        static void Main(string[] args)
        {
            // Starts as null so the finally block can tell whether the host was ever built.
            ServiceHost host = null;
            try
            {
                Console.Title = "SELNOTIX GarneRix UI launcher";
                Console.WriteLine("Initialize service ...");
                host = new ServiceHost(typeof(CallUIService), new Uri[] { new Uri(string.Format(@"net.pipe://localhost/GarneRixUIWrapper/service/{0}", Environment.UserName)) });
                host.Open();
                Console.WriteLine("The SELNOTIX GarneRix UI launcher service is running!");
                Console.WriteLine("\nPress any key to stop the service.");
                // Blocks here so the service stays open while the console waits.
                Console.ReadKey();
            }
            catch (System.Exception ex)
            {
                Console.WriteLine("Exception:\n{0}", ex.ToString());
            }
            finally
            {
                if (host != null)
                {
                    // A faulted host cannot close gracefully, so it is aborted instead.
                    if (host.State == System.ServiceModel.CommunicationState.Faulted)
                        host.Abort();
                    else
                        host.Close();
                }
            }
        }

    }
}
