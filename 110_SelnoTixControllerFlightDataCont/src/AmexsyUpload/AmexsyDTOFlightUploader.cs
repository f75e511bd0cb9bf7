/*
 * Files a flight described by an EDTOFlightLog through the upload method inherited from
 * AMEXSYFlightUploaderBase. UploadAmexsyFlight first runs ValidateFlightLog. It then resolves the
 * filing account by ICAO id and the user by user name through MSettingsManager, and swaps both for
 * the alternate filing account and its user when that account is enabled and set. ToClsFpl maps
 * the log, the AFTN address collection and the chosen account into an FPL object. That object, the
 * user and the flight's Gufi go to the base upload, whose result is returned unchanged.
 */
using SelnoTix.Domain.ASFlight.Entity.FlightAFTNAddresses;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ServiceInterfaces.Entity;
using SelnoTix.Foundation.ASWebServices.AMEXSYServiceReference;
using SelnoTix.Legacy;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Controller.FlightDataController.AmexsyUpload
{
    public class AmexsyDTOFlightUploader : AMEXSYFlightUploaderBase
    {
        /// <summary>
        /// Throws AMEXSYFlightUploadException when validation fails or when no account or user is
        /// found. Exceptions from the base upload are not caught here; AMEXSYUploader's
        /// EDTOFlightLog overload catches them and turns them into a Failure result.
        /// </summary>
        public AMEXSYUploadFlightResult UploadAmexsyFlight(EDTOFlightLog log, AFTNAddressesCollection addresses)
        {
            // Must run first: the lookups below dereference User, Account, AccountICAO and
            // UserName without their own null checks.
            ValidateFlightLog(log);

            // Get Account,
            EDTOUser user = log.FlightSpecification.User;
            var account = MSettingsManager.Instance().GetAccountByICAOId(user.Account.AccountICAO);
			if (account == null)
			{
				throw new AMEXSYFlightUploadException("Unable to find account '" + user.Account.AccountICAO + "'");
			}
			// The user is looked up by name before any account switch, so without an alternate
			// account a failed lookup is caught by the null check further down.
			var userAccount = MSettingsManager.Instance().GetUserByUsername(user.UserName);

            // When the alternate account is used, the user found by name is discarded and replaced
            // by the user GetUser returns for that account. The upload then runs under that user,
            // and the alternate account's name becomes PPSName.
            if (account.EnableAlternateFilingAccount && account.AlternateFilingAccount != null)
            {
                account = account.AlternateFilingAccount;
                userAccount = MSettingsManager.Instance().GetUser(account, true);
            }

			// Catches both a failed lookup by name and a failed GetUser for the alternate account.
			if (userAccount == null)
			{
				throw new AMEXSYFlightUploadException("Unable to find valid user for Acount: " + account.Name);
			}

			// Get FPL form log
			FPL FPL = ToClsFpl(log, addresses, account);


			// Upload via AmexSyService
			return base.UploadAMEXSYFlight(userAccount, log.FlightSpecification.Gufi, FPL);
		}

        /// <summary>
        /// Copies specification and log fields one to one into FPL fields, turning most null
        /// strings into empty ones. Counts use InvariantCulture. Durations use the TimeSpan format
        /// "hhmm", so an actual time of 2 h 35 min gives "0235". A span of a day or more keeps only
        /// its hours component, because hh does not include days.
        /// </summary>
        private FPL ToClsFpl(EDTOFlightLog log, AFTNAddressesCollection addresses, IAccount account)
        {
            EDTOFlightSpecification spec = log.FlightSpecification;
            // May return null; ATCType is then written as an empty string.
            IEATCTypeOfFlight typeOfFlight = FPLHelper.ToATCTypeOfFlight(spec.ATCData.ATCFlightType);


            // ATCID and FlightLogID both prefer ATCCallsign and fall back to FLTNumber. ATCCover
            // is "C" only when the dinghies are covered. ATCAddr is the string form of the whole
            // address collection.
            var fpl = new FPL()
            {
                FlightLogID = GetFlightLogId(log.FlightSpecification) ?? string.Empty,
                PPSName = account.Name ?? string.Empty,
                SchTimeDep = spec.DepartureTime.ToString("yyyyMMddHHmm"),
                ATCNum = spec.ATCData.NumberOfAircrafts.ToString(System.Globalization.CultureInfo.InvariantCulture),
                ATCID = spec.ATCCallsign ?? spec.FLTNumber ?? string.Empty,
                ATCRule = FPLHelper.GetShortFlightRules(spec.ATCData.FlightRules),
                ATCType = (typeOfFlight != null) ? typeOfFlight.ShortDescription : string.Empty,
                ATCTOA = spec.Aircraft.AircraftTypeSpecification.AircraftType.AircraftICAOId,
                ATCWake = FPLHelper.GetShortWakeTurbCat(spec.Aircraft.AircraftTypeSpecification.AircraftType.WakeTurbulenceCategory),
                ATCEqui = spec.Aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.ToString(),
                ATCSSR = spec.Aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ToString(),
                ATCDep = spec.DepartureAirport.Identifier,
                ATCTime = spec.DepartureTime.ToString("HHmm"),
                ATCSpeed = spec.GetATCSpeed(),
                ATCFL = spec.GetATCFlightLevel(),
                ATCDest = (spec.DestinationAirport.Identifier ?? string.Empty),
                ATCEET = log.FlightTimes.ActualTime.AsTimeSpan().ToString("hhmm"),
                ATCAlt1 = spec.ALT1 != null ? spec.ALT1.Identifier : string.Empty,
                ATCAlt2 = spec.ALT2 != null ? spec.ALT2.Identifier : string.Empty,
                ATCEndu = log.FlightTimes.ATCEndurance.AsTimeSpan().ToString("hhmm"),
                ATCPers = spec.ATCData.ATCSupplementaryInfo.PersonsOnBoard,
                ATCRadi = spec.Aircraft.AircraftATCInfo.AircraftFrequencyAvailability.ToString(),
                ATCSurv = spec.Aircraft.AircraftATCInfo.AircraftSurvivalEquipment.ToString(),
                ATCJack = spec.Aircraft.AircraftATCInfo.AircraftLifeJacketEquipment.ToString(),
                ATCDing = spec.Aircraft.AircraftATCInfo.NumberOfDinghies.ToString(System.Globalization.CultureInfo.InvariantCulture),
                ACFTRegNumber = spec.Aircraft.AircraftTailNumber ?? string.Empty,
                ATCCover = spec.Aircraft.AircraftATCInfo.DinghiesCovered ? "C" : string.Empty,
                ATCCap = spec.Aircraft.AircraftATCInfo.DinghiesCapacity.ToString(System.Globalization.CultureInfo.InvariantCulture),
                ATCColo = spec.Aircraft.AircraftATCInfo.DinghiesColor ?? string.Empty,
                ATCAcco = spec.Aircraft.AircraftATCInfo.AircraftColorAndMarkings ?? string.Empty,
                ATCRem = spec.ATCData.ATCSupplementaryInfo.Remarks ?? string.Empty,
                ATCPIC = spec.ATCData.ATCSupplementaryInfo.PilotInComand ?? string.Empty,
                ATCRoute = spec.FlightRoute.ATCRoute ?? string.Empty,
                ATCInfo = spec.ATCItem18Code ?? string.Empty,
                ATCAddr = addresses.ToString()
            };

            return fpl;
        }

        /// <summary>
        /// Validates the given flightlog
        /// </summary>
        /// <param name="flightLog">The flightlog</param>
        /// <remarks>
        /// Throws a AMEXSYFlightUploadException if validation fails
        /// </remarks>
        private void ValidateFlightLog(EDTOFlightLog flightLog)
        {
            if (flightLog == null)
            {
                throw new AMEXSYFlightUploadException("Flightlog is null");
            }
            if (flightLog.FlightSpecification == null)
            {
                throw new AMEXSYFlightUploadException("Flight specification is null");
            }
            // User and its Account are checked together and report the same message.
            if (flightLog.FlightSpecification.User == null || flightLog.FlightSpecification.User.Account == null)
            {
                throw new AMEXSYFlightUploadException("User is null");
            }
            if (string.IsNullOrWhiteSpace(flightLog.FlightSpecification.User.Account.AccountICAO))
            {
                throw new AMEXSYFlightUploadException("Account ICAO not specified");
            }
            if (string.IsNullOrWhiteSpace(flightLog.FlightSpecification.User.UserName))
            {
                throw new AMEXSYFlightUploadException("Username not specified");
            }
            // Required even though ATCID and FlightLogID use FLTNumber only when ATCCallsign is
            // null.
            if (string.IsNullOrWhiteSpace(flightLog.FlightSpecification.FLTNumber))
            {
                throw new AMEXSYFlightUploadException("FLTNumber not specified");
            }
        }

        private string GetFlightLogId(EDTOFlightSpecification flightSpec)
        {
            // Joins callsign or flight number, departure and destination with hyphens: callsign
            // ABC123 from EHAM to EGLL gives "ABC123-EHAM-EGLL". A null argument leaves its slot
            // empty, because string.Format writes null as an empty string.
            return string.Format("{0}-{1}-{2}", flightSpec.ATCCallsign ?? flightSpec.FLTNumber, flightSpec.DepartureAirport.Identifier, flightSpec.DestinationAirport.Identifier);
        }
    }
}
