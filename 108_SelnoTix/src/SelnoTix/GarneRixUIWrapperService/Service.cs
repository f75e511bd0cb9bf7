using System.ServiceModel;
using System.ServiceProcess;

using log4net;


namespace SelnoTix.GarneRixUIWrapperService
{
	using System.ServiceModel;

	/// <summary>
	/// Windows service that hosts CallUIService through WCF.
	/// </summary>
	class Service : ServiceBase
	{
		public ServiceHost serviceHost = null;

    private static readonly ILog log = LogManager.GetLogger(typeof(Service));

		/// <summary>
		/// Public Constructor for Service.
		/// </summary>
		public Service()
		{
			this.ServiceName = "GarneRixUIWrapper";
      log.DebugFormat("ServiceHost: {0}", serviceHost);
		}

		/// <summary>
		/// The main entry point for the process
		/// </summary>
		public static void Main()
		{
      log.Debug("In main");
			// Blocks until the service stops.
			ServiceBase.Run(new Service());

      log.Debug("Finish in main");
		}

		/// <summary>
		/// Executes when a Start command is sent to the service by the Service Control Manager (SCM) or when the operating system starts (for a service that starts automatically). Specifies actions to take when the service starts.
		/// </summary>
		/// 
		protected override void OnStart(string[] args)
		{
			log.Debug("Starting up");

			// A host left from an earlier start is closed before a new one is opened.
			if (serviceHost != null) 
			{ 
				serviceHost.Close(); 
			}

			// Host the service at the configured address.
			serviceHost = new ServiceHost(typeof(CallUIService));

			// Open the ServiceHost to create listeners and start listening for messages.
			serviceHost.Open();
		}

		/// <summary>
		/// Executes when a Stop command is sent to the service by the Service Control Manager (SCM). 
		/// - Specifies actions to take when a service stops running.
		/// </summary>
		protected override void OnStop()
		{
			log.Debug("Stopping service");

			if (serviceHost != null)
			{
				serviceHost.Close();
				// Cleared so that a later stop or start does not close the same host again.
				serviceHost = null;
			}
		}
	}
}
