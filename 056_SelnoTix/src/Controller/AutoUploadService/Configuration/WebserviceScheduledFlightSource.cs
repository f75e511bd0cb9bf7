/*
 * Loads the user's scheduled flights for auto calculation from the upload webservice adapter and
 * wraps them in a sorted CScheduledFlightAutoCollection that shares this source's flight chooser
 * and email manager.
 */
using System.Collections.Generic;
using SelnoTix.Controller.AutoUploadService.Interfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASUploadScheduleFlight.Adapter;
using SelnoTix.Domain.ASUploadScheduleFlight.ASEmailHandler;
using SelnoTix.Domain.ASUploadScheduleFlight.Configuration;
using ConfigurationUtilities;

namespace SelnoTix.Controller.AutoUploadService.Configuration
{
    // Data source of flights for auto calculation
    public class WebserviceScheduledFlightSource : IScheduledFlightSource
    {
        private readonly IAutoUploadFlightChooser _flightChooser;
        private readonly MSendEmailManager _emailManager;

        public WebserviceScheduledFlightSource(IAutoUploadFlightChooser chooser, MSendEmailManager emailManager)
        {
            _flightChooser = chooser;
            _emailManager = emailManager;
        }

        public CScheduledFlightAutoCollection GetScheduledFlights(ASInterfaces.UserInterfaces.IUser user)
        {
            // The user's configuration flag picks between two adapter calls: the newer one, which
            // also asks for next-leg data in the SchedNextLegExt format, and the older one.
            var use = ConfigurationHelper.GetConfiguration(user).Features.UseNewWebserviceBool;
            IEnumerable<IEScheduledFlightAuto> flights;
            if (use)
            {
                flights =  MUploadScheduleFlightWsAdapter.GetFlightsForAutoUploadNew(user, NextLegDataFormat.SchedNextLegExt);
            }
            else
            {
                flights = MUploadScheduleFlightWsAdapter.GetFlightsForAutoUpload(user);
            }

            // Passing the email manager here lets the later readiness checks hand it to the
            // chooser.
            return new CScheduledFlightAutoCollection(flights, _flightChooser, _emailManager);
        }
    }
}
