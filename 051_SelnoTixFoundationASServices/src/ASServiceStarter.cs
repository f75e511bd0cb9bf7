/*
 * Checks the three service strings, then hands Topshelf a configuration that builds a JalreVo
 * subclass carrying the service name, starts and stops it, and runs it as a local service under
 * that name. Start and construction errors are logged and rethrown, while an error in the
 * configuration callback itself is only logged.
 */
using System;
using System.ServiceModel.Description;
using SelnoTix.Utility.ASErrorHandling;
using Topshelf;
using Topshelf.ServiceConfigurators;

namespace SelnoTix.Foundation.ASServices
{
    /// <summary>
    /// Provides ability to create a windows service that uses WCF to communication with other windows services
    /// </summary>
    public static class ASServiceStarter
    {
        /// <summary>
        /// Starts a service using topshelf.net
        /// </summary>
        public static void StartService<T>(string ServiceName, string ServiceDisplayName, string ServiceDescription) where T: JalreVo, new()
        {
            // The name must be non-blank and hold no space character, so "My Svc" throws while
            // "MySvc" passes.
            if(string.IsNullOrWhiteSpace(ServiceName) || ServiceName.Contains(" "))
            {
                throw new ArgumentException("ServiceName");
            }

            if (string.IsNullOrWhiteSpace(ServiceDisplayName))
            {
                throw new ArgumentException("ServiceDisplayName");
            }

            if (string.IsNullOrWhiteSpace(ServiceDescription))
            {
                throw new ArgumentException("ServiceDescription");
            }
            // The lambdas below capture this one logger, so start, construction and configuration
            // errors all go to it.
            ASLog log = ASLogManager.Instance.GetLogger(typeof(ASServiceStarter));

            HostFactory.Run(x => 
            {
                try
                {
                    x.Service(
                        (ServiceConfigurator<T> s) =>
                        {
                            // A start failure is logged and rethrown, so the host does not
                            // report the service as started.
                            s.WhenStarted((T b) =>
                            {
                                try
                                {
                                    b.StartService();
                                }
                                catch (Exception ex)
                                {
                                    log.CriticalError("Exception during start", ex);
                                    throw;
                                }
                            });
                            s.WhenStopped((T b) =>
                            {
                                b.StopService();
                            });
                            s.ConstructUsing(t =>
                            {
                                try
                                {
                                    // The new() constraint allows the parameterless constructor;
                                    // the checked ServiceName is then set on each instance
                                    // Topshelf builds.
                                    T t1 = new T() { ServiceName = ServiceName};
                                    return t1;
                                }
                                catch(Exception ex)
                                {
                                    log.CriticalError("Error during construct", ex);
                                    throw;
                                }
                            });
                        }
                        );
                    x.RunAsLocalService();

                    x.SetDisplayName(ServiceDisplayName);
                    x.SetDescription(ServiceDescription);
                    // The same checked ServiceName serves as the service name, while the display
                    // name and description are only descriptive text.
                    x.SetServiceName(ServiceName);
                }
                catch (Exception ex)
                {
                    // The exception is not rethrown, so it does not leave the configuration
                    // callback.
                    log.CriticalError("Error during init", ex);
                }
            });
        }
    }
}
