/*
 * Runs validation of one route on a BackgroundWorker thread so the caller returns at once. The
 * constructor wires DoWork, Validateroute starts it, and DoWork hands the stored route to the
 * controller's ValidateRoute. Failures are logged, not rethrown. Disposing the worker also
 * disposes the controller it holds.
 */
using System;
using System.ComponentModel;

using SelnoTix.Domain.ASRoute;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Controller.RouteDataController
{
    /// <summary>
    /// Background worker to validate 
    /// routes that have been accepted by client
    /// </summary>
    public class RouteValidationWorker : IDisposable
    {
        private readonly BackgroundWorker backgroundWorker;

        private readonly ASLog log = ASLogManager.Instance.GetLogger(typeof(RouteValidationWorker));

        public CRouteDataController RouteDataController { get; set; }

        public EFlightRoute Route { get; set; }

        public RouteValidationWorker(CRouteDataController routeDataController, EFlightRoute route)
        {
            this.backgroundWorker = new BackgroundWorker();

            this.backgroundWorker.DoWork += DoWork;

            RouteDataController = routeDataController;

            this.Route = route;
        }

        public void Validateroute()
        {
            // A call made while a run is still in progress is dropped rather than queued, because
            // RunWorkerAsync throws when the worker is busy.
            if(this.backgroundWorker.IsBusy)
            {
                return;
            }

            this.backgroundWorker.RunWorkerAsync();
        }

        private void DoWork(object sender, DoWorkEventArgs e)
        {
            try
            {
                this.RouteDataController.ValidateRoute(this.Route);
            }
            catch(Exception ex)
            {
                // Without this catch the exception would only reach
                // RunWorkerCompletedEventArgs.Error, and no completion handler is attached.
                this.log.Warning("Unknown error in route validator worker", ex);
            }
        }

        protected virtual void Dispose(bool disposing)
        {
            if(disposing)
            {
                this.backgroundWorker?.Dispose();
                // Disposes the controller passed in, so callers must not use that controller after
                // disposing this worker.
                this.RouteDataController?.Dispose();
            }
        }

        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
