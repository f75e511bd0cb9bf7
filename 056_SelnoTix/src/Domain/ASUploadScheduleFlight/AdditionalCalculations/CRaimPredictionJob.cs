/*
 * Produces the RAIM prediction PDF for one flight and hands it to the base upload job.
 * GetDocumentData returns null in four cases: the prediction feature is off for the account, the
 * aircraft has no RAIM settings, the flight log is not an EFlightLog, or the prediction call
 * fails. A null return makes Execute skip the upload. Exceptions thrown here propagate to Execute,
 * which logs them.
 */
using System;
using System.ComponentModel;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.Mediator;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Utility.ASErrorHandling;
using ASInterfaces.UserInterfaces;
using ASRaimPrediction.Entity;
using ASRaimPrediction.Mediator;

namespace SelnoTix.Domain.ASUploadScheduleFlight.AdditionalCalculations
{
	public class CRaimPredictionJob : CUploadDocumentJob
	{
		public CRaimPredictionJob(BackgroundWorker worker, ASLog logger, EFlightSpecification flightSpec, IFlightLog flightLog, IUser user, int flightlogIdInt)
			: base(worker, logger, flightSpec, flightLog, user, flightlogIdInt)
		{
		}

		internal override string DocumentType
		{
			get { return "AutoRaimPrediction"; }
		}

		internal override string DocumentName
		{
			get { return "Raim prediction"; }
		}

		/// <summary>
		/// The uploaded document expires 14 days after departure: a departure at 08:00 on the 1st
		/// expires at 08:00 on the 15th.
		/// </summary>
		internal override DateTime ExpirationTime
		{
			get { return this.FlightSpec.DepartureTime.AddDays(14); }
		}

		internal override byte[] GetDocumentData()
		{
			if (!MRaimPredictionManager.Instance(User).IsEnabled(User.CurrentAccount.Name))
				return null;

			ERaimPredictionResult raimResult;

			IMRaimSettingsManager raimSettingsManager = MRaimSettingsManager.CreateManagerInstance(ASConfiguration.EApplication.UserInstance(User));

			// Only upload if option raim is selected in settings for the aircraft
			IEAircraftRaimSettings aircraftSettings = raimSettingsManager.GetRaimSettings(this.FlightSpec);
			if (aircraftSettings == null)
				return null;

			// Progress is reported only after both settings checks pass, so flights without RAIM
			// produce no progress message.
			this.DoProgress(FlightSpec.MagicString, string.Format("Getting {0}", DocumentName));
			var flightlog = this.FlightLog as EFlightLog;
			if (flightlog == null)
			{
				Logger.Info(string.Format("Flighlog must be EFlightLog to get {0}.", DocumentName));
				return null;
			}

			// The request carries the callsign, the tail number, the flight log and both
			// alternates ALT1 and ALT2.
			var request = new ERaimPredictionRequest(this.User, aircraftSettings, FlightSpec.ATCCallsign, FlightSpec.Aircraft.TailNumber, flightlog, FlightSpec.ALT1, FlightSpec.ALT2);
			raimResult = MRaimPredictionManager.Instance(this.User).GetRaimPrediction(request);
			if (!raimResult.Succeeded)
			{
				Logger.Info(string.Format("Read of {0} failed.", DocumentName));
				return null;
			}
			return raimResult.Pdf;
		}
	}
}
