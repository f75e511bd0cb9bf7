/*
 * Routes uploads to service-based uploaders and picks a filing type from settings. The EFlightLog
 * overload checks the parent chain with CanUpload and delegates to PPS8AMEXSYFlightUploader with
 * the given user, letting its exceptions propagate. The EDTOFlightLog overload delegates to
 * AmexsyDTOFlightUploader and turns any exception from it into a Failure result.
 * GetAmexsyFilingType combines user settings with aircraft flags and the configured FILEAS
 * endpoint key.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using System;
using SelnoTix.Domain.ASFlight.Entity.FlightAFTNAddresses;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Domain.ServiceInterfaces.Entity;
using ASConfiguration;
using SelnoTix.Utility.ASErrorHandling;
using ASInterfaces.UserInterfaces;
using System.Configuration;

namespace SelnoTix.Controller.FlightDataController.AmexsyUpload
{
    public class AMEXSYUploader : IAmexsyUploader
    {
        private static ASLog m_logger = ASLogManager.Instance.GetLogger(typeof(AMEXSYUploader));

        /// <summary>
        /// Accepts the log only when it, its parent, the parent's user and that user's current
        /// account are all non-null; addresses are not checked.
        /// </summary>
        public bool CanUpload(EFlightLog log, AFTNAddressesCollection addresses)
        {
            if (log == null)
            {
                return false;
            }
            if (log.Parrent == null)
            {
                return false;
            }
            if (log.Parrent.User == null)
            {
                return false;
            }
            if (log.Parrent.User.CurrentAccount == null)
            {
                return false;
            }

            return true;
        }

        public AMEXSYUploadFlightResult UploadToAmexsy(EFlightLog log, AFTNAddressesCollection addresses, IUser currentUser)
        {
            AMEXSYUploadFlightResult result = new AMEXSYUploadFlightResult();

            if (!this.CanUpload(log, addresses))
                throw new InvalidOperationException("Can't upload given flightlog");

            // Used here only to produce the debug message.
            var flightSpec = log.Parrent as EFlightSpecification;
            m_logger.Debug("Starting AMEXSY upload for flight: " + flightSpec.ExtendedMagicString);

            var uploader = new PPS8AMEXSYFlightUploader() { CurrentUser = currentUser };

            // Exceptions from this uploader are not caught, unlike those in the DTO overload
            // below.
            return uploader.UploadAMEXSYFlight(log, addresses);
        }

        public AMEXSYUploadFlightResult UploadToAmexsy(EDTOFlightLog log, AFTNAddressesCollection addresses)
        {
            AMEXSYUploadFlightResult result = new AMEXSYUploadFlightResult();

            // Thrown outside the try block, so a missing log or specification reaches the caller
            // as an exception, not as a failure result.
            if (log == null || log.FlightSpecification == null)
            {
                throw new InvalidOperationException("Can't upload given flightlog");
            }

            // Also outside the try block: the airport identifiers are read before any exception is
            // converted.
            m_logger.Debug("Starting AMEXSY upload for flight (DTO): " + log.FlightSpecification.DepartureAirport.Identifier + " - " + log.FlightSpecification.DestinationAirport.Identifier);
            try
            {
                AmexsyDTOFlightUploader amexUploader = new AmexsyDTOFlightUploader();
                result = amexUploader.UploadAmexsyFlight(log, addresses);
            }
            catch (Exception e)
            {
                // The failure result carries a fixed header and the exception's message, so
                // validation errors from AmexsyDTOFlightUploader surface here as text.
                result.Result = CBUploadResult.Failure;
                result.ResultHeader = "Error filing via AMEXSY";
                result.ResultMessage = e.Message;
            }

            return result;
        }

        public string GetAmexsyFilingType(IUser user, IEAircraft aircraft)
        {
            // Checks run in order and a later match overwrites an earlier one, so FILEAS outranks
            // TESTCFMU, which outranks LIVECFMU. With live CFMU in the user settings and test CFMU
            // on the aircraft, the result is "TESTCFMU". Without any match it stays "NONE".
            string type = "NONE";
            IUserSettings uSettings = EApplication.UserInstance(user).UserSettings;
			if (uSettings.UseLIVECFMU || (aircraft != null && aircraft.UseLIVECFMU))
			{
				type = "LIVECFMU";
			}
			if (uSettings.UseTESTCFMU || (aircraft != null && aircraft.UseTESTCFMU))
			{
				type = "TESTCFMU";
			}
			// A null aircraft is allowed; only the user settings are consulted then. FILEAS is
			// chosen only when the endpoint key has a non-empty app setting; otherwise the earlier
			// choice stands.
			if (uSettings.UseFILEAS || (aircraft != null && aircraft.UseFILEAS)) {
				if (!string.IsNullOrEmpty(ConfigurationManager.AppSettings[CAmexsyUploadController.GetFILEAS_ENDPOINTKEY]))
				{
					type = "FILEAS";
				}
            }

            return type;
		}
	}
}
