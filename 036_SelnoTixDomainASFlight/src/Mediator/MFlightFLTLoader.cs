/*
 * Holds the per-user services a flight loader needs. The constructor takes the aircraft repository
 * and ATC callsign manager from the user's application instance. NAV data and airport managers are
 * looked up again for each given date. The additional-airport-information manager is built on
 * first use and then reused. A helper writes an error code and message into the caller's error
 * result.
 */
using System;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.ASFlight.Mediator
{
    public partial class MFlightFLTLoader
    {
        private bool m_HasPaxBeenInitialized = false;
        private readonly global::ASInterfaces.ManagerInterfaces.IMATCCallsignManager m_ATCCallsignManager;
        /// <summary>
        /// Composite format string whose {0} placeholder takes one argument when it is formatted.
        /// </summary>
        private const string m_UserAirportNotValidMessage =
"User airport {0} invalid - Missing FIR Icao code - DataEditor -> USERAPT";
        private readonly IUser m_user;

        private readonly ASInterfaces.ManagerInterfaces.Manager_interfaces.IMAircraftRepository m_aircraftRepository;
        private ASInterfaces.ManagerInterfaces.Manager_interfaces.IMCrewRepository m_CrewRepository = null;
        private ASInterfaces.ManagerInterfaces.Manager_interfaces.IMAdditionalAirportInformationManager
            m_AdditionalAirportInformationManager = null;

        private Adapters.IEDefaultAircraftConfiguration m_StandardACConfiguration = null;

        public MFlightFLTLoader(IUser user)
        {
            m_user = user;
            m_aircraftRepository = ASConfiguration.EApplication.UserInstance(user).AircraftManager.GetAircraftRepository();
            m_StandardACConfiguration = null;
            m_ATCCallsignManager = ASConfiguration.EApplication.UserInstance(user).ATCCallsignManager;
        }


        private ASNAV.NAVDataHelper GetNAVDataHelper(DateTime dateTime)
        {
            // Picks the most recent valid installed NAV data set for the given date, so results
            // depend on the date passed in.
            return ASNAV.NAVDataHelper.Instance(ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetInstalledNAV2Data().GetMostRecentValidNAVDataSet(dateTime, true));
        }

        private global::ASInterfaces.ManagerInterfaces.IAirportManager GetAirportManagerInstance(DateTime dateTime)
        {
            return Airport.AirportManager.GetInstance(dateTime, m_user);
        }

        private ASInterfaces.ManagerInterfaces.Manager_interfaces.IMAdditionalAirportInformationManager
            AdditionalAirportInformationManager
        {
            get
            {
                // Created only on the first read for this user, then cached in the field for later
                // reads.
                if (m_AdditionalAirportInformationManager == null)
                {
                    m_AdditionalAirportInformationManager = Airport.MAdditionalAirportInformationManager.CreateManagerInstance(m_user);
                }

                return m_AdditionalAirportInformationManager;
            }
        }

        /// <summary>
        /// The error result is passed by ref, so both assignments reach the caller's own variable
        /// even if the type is a value type.
        /// </summary>
        private void SetErrorResultErrorCodeAndErrorString(
            ref FlightSpecificationErrorHandling.FlightSpecificationErrorResult errorResult, FlightSpecificationErrorHandling.FlightSpecificationErrorCode errorCode, string errorString)
        {
            errorResult.ErrorCode = errorCode;
            errorResult.ErrorString = errorString;
        }
    }
}
