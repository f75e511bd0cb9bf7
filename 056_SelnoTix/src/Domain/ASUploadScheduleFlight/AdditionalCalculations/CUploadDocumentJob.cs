/*
 * Base for background jobs that fetch one flight document and store it on the document upload
 * server against a flight log id. Execute calls the subclass's GetDocumentData, then Upload with
 * the subclass's ExpirationTime; a null document ends the job without a log entry. Progress goes
 * to the BackgroundWorker as CAdditionalCalculationJobState objects. Failures in reading or
 * uploading are logged at Info rather than thrown out of Execute, so one failing document does not
 * stop the caller.
 */
using System;
using System.ComponentModel;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASErrorHandling;
using ASDocumentUpload.Mediator;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.ASUploadScheduleFlight.AdditionalCalculations
{
	public abstract class CUploadDocumentJob : IAdditionalCalculation
	{
		private readonly BackgroundWorker m_worker;
		private readonly ASLog m_logger;
		private readonly EFlightSpecification m_flightSpec;
		private readonly IFlightLog m_flightLog;
		private readonly IUser m_user;
		private readonly int m_flightlogIdInt;

		/// <summary>
		/// Subclasses supply the server type key, which also selects the earlier upload to replace,
		/// a display name for messages, and the expiry time.
		/// </summary>
		internal abstract string DocumentType { get; }
		internal abstract string DocumentName { get; }
		internal abstract DateTime ExpirationTime { get; }

		public CUploadDocumentJob(BackgroundWorker worker, ASLog logger, EFlightSpecification flightSpec, IFlightLog flightLog, IUser user, int flightlogIdInt)
		{
			m_worker = worker;
			m_logger = logger;
			m_flightSpec = flightSpec;
			m_flightLog = flightLog;
			m_user = user;
			m_flightlogIdInt = flightlogIdInt;
		}

		public EFlightSpecification FlightSpec
		{
			get { return m_flightSpec; }
		}

		public IFlightLog FlightLog
		{
			get { return m_flightLog; }
		}

		public IUser User
		{
			get { return m_user; }
		}

		public ASLog Logger
		{
			get { return m_logger; }
		}

		public int FlightlogIdInt
		{
			get { return m_flightlogIdInt; }
		}

		public void Execute()
		{
			byte[] documentData;
			// Reading and uploading are caught separately so the log says which step failed.
			try
			{
				documentData = this.GetDocumentData();
				if (documentData == null)
					return;
			}
			catch (Exception ex)
			{
				Logger.Info(string.Format("An error occurred while reading {0}.", DocumentName), ex);
				return;
			}

			try
			{
				this.Upload(documentData, this.ExpirationTime);
			}
			catch (Exception ex)
			{
				Logger.Info(string.Format("An error occurred while uploading {0}.", DocumentName), ex);
			}
		}

		internal abstract byte[] GetDocumentData();

		/// <summary>
		/// The percent is always 0; only the state object carries information.
		/// BackgroundWorker.ReportProgress throws if the worker does not report progress.
		/// </summary>
		internal void DoProgress(string magicString, string message)
		{
			var state = new CAdditionalCalculationJobState
			{
				MagicString = magicString,
				Message = message
			};

			m_worker.ReportProgress(0, state);
		}

		internal void Upload(byte[] fileData, DateTime expirationTime)
		{
			this.DoProgress(this.FlightSpec.MagicString, string.Format("Uploading {0}", DocumentName));

			try
			{
				// First delete any previous document with same id and type
				MDocumentUploadServerManager.Instance.DeleteDocument(this.FlightlogIdInt, this.DocumentType);

				// A false result means the server found no flight for FlightlogIdInt; it is only
				// logged, and by then the earlier document has already been deleted.
				if (!MDocumentUploadServerManager.Instance.UploadFlightDocument(this.FlightlogIdInt, "Raim prediction", this.DocumentType, fileData, expirationTime))
				{
					Logger.Info("Flight for document upload not found.");
				}
			}
			catch (Exception ex)
			{
				Logger.Info(string.Format("Upload of {0} failed.", DocumentName), ex);
			}
		}
	}
}
