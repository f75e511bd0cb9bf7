/*
 * Raises one user notification about minimum equipment list limitations on a flight specification
 * and keeps its id on the MEL specification, so the next call can replace it.
 * UpdateMelSpecification recalculates the MEL data through a manager built for the specification's
 * user. If recalculation leaves no MEL specification, it removes the stored notification. Apart
 * from the specification itself, the two methods share only that stored id.
 */
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification;
using SelnoTix.Domain.ASFlight.Mediator;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.Enums;
using System;
using System.Linq;
using CInfoErrorController = CErrorController.CInfoErrorController;

namespace SelnoTix.Controller.FlightDataController.MinimumEquipmentList
{
    public class MinimumEquipmentListHandler
    {
        #region Constants
        private const string WarningMessage = "MEL RESTRICTION DETECTED: Please refer to the MEL section in the preview window for details.";
        #endregion Constants

        #region Methods
        public static void SendWarnings(IEFlightSpecification flightSpec)
        {
            // Without limitations nothing is sent or removed, so an earlier notification stays in
            // place.
            if (flightSpec == null || flightSpec.MelSpecification == null || flightSpec.MelSpecification.MelLimitations == null ||
                !flightSpec.MelSpecification.MelLimitations.Any())
            {
                return;
            }
            // The previous notification is removed first, so repeated calls replace the message
            // rather than stack it.
            if (flightSpec.MelSpecification.LastWarningMessageGuid != Guid.Empty)
            {
                CInfoErrorController.Instance.RemoveNotification(flightSpec.MelSpecification.LastWarningMessageGuid);
            }

            var affectedRoute = "";
            // Each route whose maximum flight level is not valid is appended in a fixed order. For
            // example, invalid destination and ALTN2 limits give "destination, ALTN2".
            if (flightSpec.MelSpecification.MaxDestRouteFlightLevel != null && !flightSpec.MelSpecification.MaxDestRouteFlightLevel.Valid)
            {
                affectedRoute = "destination";
            }
            if (flightSpec.MelSpecification.MaxAlt1RouteFlightLevel != null && !flightSpec.MelSpecification.MaxAlt1RouteFlightLevel.Valid)
            {
                affectedRoute = (string.IsNullOrEmpty(affectedRoute) ? "ALTN1" : String.Format("{0}, ALTN1", affectedRoute));
            }
            if (flightSpec.MelSpecification.MaxAlt2RouteFlightLevel != null && !flightSpec.MelSpecification.MaxAlt2RouteFlightLevel.Valid)
            {
                affectedRoute = (string.IsNullOrEmpty(affectedRoute) ? "ALTN2" : String.Format("{0}, ALTN2", affectedRoute));
            }
            if (flightSpec.MelSpecification.MaxDAltRouteFlightLevel != null && !flightSpec.MelSpecification.MaxDAltRouteFlightLevel.Valid)
            {
                affectedRoute = (string.IsNullOrEmpty(affectedRoute) ? "T/O ALTN" : String.Format("{0}, T/O ALTN", affectedRoute));
            }

            Guid guid;
            if (!String.IsNullOrEmpty(affectedRoute))
            {
                // The route list fills {1}, and the fixed warning text fills {0} on a new line
                // after it.
                var message = String.Format("FlightLevel restriction in selected {1} route(s)!\n{0}", WarningMessage, affectedRoute);
                // Any affected route raises the message at Error level; without one, only the
                // plain text goes out as a Warning.
                guid = CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Error, message, flightSpec?.UniqueId);
            }
            else
            {
                guid = CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning, WarningMessage, flightSpec?.UniqueId);
            }

            // Stored so the next SendWarnings or UpdateMelSpecification call can remove this
            // notification.
            flightSpec.MelSpecification.LastWarningMessageGuid = guid;
        }

        public static void UpdateMelSpecification(IEFlightSpecification flightSpec, bool keepAdjusted = true)
        {
            if (flightSpec == null || flightSpec.User == null)
            {
                return;
            }
            // The id is read before Recalculate because the check afterwards handles
            // MelSpecification having become null, when it could no longer be read.
            Guid oldGuid = Guid.Empty;
            if (flightSpec != null && flightSpec.MelSpecification != null)
            {
                oldGuid = flightSpec.MelSpecification.LastWarningMessageGuid;
            }
            MMelManager manager = (MMelManager)MMelManager.CreateManagerInstance(flightSpec.User);
            manager.Recalculate(flightSpec, keepAdjusted);
            if (oldGuid != Guid.Empty && flightSpec != null && flightSpec.MelSpecification == null)
            {
                CInfoErrorController.Instance.RemoveNotification(oldGuid);
            }
        }
        #endregion Methods
    }
}
