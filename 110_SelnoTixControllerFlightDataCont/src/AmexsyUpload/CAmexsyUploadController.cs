/*
 * Wraps one IAmexsyUploader supplied at construction and forwards upload and filing-type calls to
 * it. For an EFlightLog upload it runs BeforeUpload, rejects logs the uploader's CanUpload
 * refuses, passes CurrentUser along, then runs AfterUpload. The EDTOFlightLog overload forwards
 * directly, without hooks or the check. The class also exposes the app setting key name for the
 * FILEAS endpoint.
 */
using System;
using SelnoTix.Domain.ASFlight.Entity.FlightAFTNAddresses;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ServiceInterfaces.Entity;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Controller.FlightDataController.AmexsyUpload
{
    public class CAmexsyUploadController
    {
        public CAmexsyUploadController(IAmexsyUploader uploader)
        {
            m_uploader = uploader;
            // Stays null until the CurrentUser setter is called, and the EFlightLog upload passes
            // whatever value it holds.
            m_CurrentUser = null;
        }

		/// <summary>
		/// Read by AMEXSYUploader.GetAmexsyFilingType through GetFILEAS_ENDPOINTKEY to look up the
		/// FILEAS endpoint setting.
		/// </summary>
		private const string FILEAS_ENDPOINTKEY = "FILEASServiceEndpointAddress";

        /// <summary>
        /// If the uploader throws, AfterUpload does not run, while BeforeUpload already has.
        /// </summary>
        virtual public AMEXSYUploadFlightResult UploadToAmexsy(EFlightLog log, AFTNAddressesCollection addresses)
        {
            AMEXSYUploadFlightResult result = new AMEXSYUploadFlightResult();

            this.BeforeUpload(log);

            // Checked before delegating, so the uploader's own CanUpload guard inside
            // UploadToAmexsy is reached only for logs that pass here.
            if (!m_uploader.CanUpload(log, addresses))
            {
                throw new InvalidOperationException("Given amexsy uploader component is unable to upload the given flightlog");
            }

            result = m_uploader.UploadToAmexsy(log, addresses, this.CurrentUser);

            this.AfterUpload(log);

            return result;
        }

        public AMEXSYUploadFlightResult UploadToAmexsy(EDTOFlightLog log, AFTNAddressesCollection addresses)
        {
            AMEXSYUploadFlightResult result = new AMEXSYUploadFlightResult();

            // Any check is left to the uploader; AMEXSYUploader validates the DTO itself, while
            // AmexsyTrayUploader does not.
            return m_uploader.UploadToAmexsy(log, addresses);
        }

        public string GetAmexsyFilingType(IUser user, IEAircraft aircraft)
        {
            return m_uploader.GetAmexsyFilingType(user, aircraft);
        }

		public static string GetFILEAS_ENDPOINTKEY
		{
			get { return FILEAS_ENDPOINTKEY; }
		}

        //
        // Properties

        public IUser CurrentUser
        {
            get
            {
                return m_CurrentUser;
            }
            set
            {
                m_CurrentUser = value;
            }
        }

        //
        // Protected

        protected virtual void BeforeUpload(EFlightLog log)
        {
        }

        /// <summary>
        /// Both hooks do nothing here; subclasses override them to act around each EFlightLog
        /// upload.
        /// </summary>
        protected virtual void AfterUpload(EFlightLog log)
        {
        }

        //
        // Members

        private IAmexsyUploader m_uploader;
        private IUser m_CurrentUser;
    }
}
