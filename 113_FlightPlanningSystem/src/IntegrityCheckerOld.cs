/*
 * Runs CSV integrity checks for every installed user. The constructor reads the installed users,
 * the PPS8 program files directory and the configuration data directory once.
 * ExecuteIntegrityCheck then passes both directory names to six CSV adapters for each user.
 * Instance creates the shared object under a double-checked lock.
 */
using System;
using ASInterfaces.UserInterfaces;
using System.Collections.Generic;
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Domain.ASFlight.Mediator.Adapters.Taxi;
using SelnoTix.Domain.Crew;
using SelnoTix.Domain.ASFlight.Mediator.Adapters.RaimPrediction;
using SelnoTix.Domain.ASFlight.Mediator.Adapters.FuelStatistics;
using SelnoTix.Domain.BorderIntersection.Managers.PermitManager;
using SelnoTix.Domain.ASFlight.Mediator;

namespace FlightPlanningSystem
{
	/// <summary>
	/// Old integrity checker, only checking for CSV files.
	/// </summary>
	public sealed class IntegrityCheckerOld
	{
		private static IntegrityCheckerOld instance = null;

		/// <summary>
		/// Lock object guarding the first creation in Instance.
		/// </summary>
		private static object syncRoot = new Object();

		/// <summary>
		/// Captured at construction, so users installed after the instance exists are not checked.
		/// </summary>
		private ICollection<IUser> m_Users;
		private ASDirectory m_TemplateDir;
		private ASDirectory m_ConfigurationDir;

		/// <summary>
		/// Public, so callers can also build separate instances outside Instance, each reading
		/// settings afresh.
		/// </summary>
		public IntegrityCheckerOld()
		{
			m_Users = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetAllInstalledUsers();
			m_TemplateDir = new ASDirectory(ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetProgramFilesDir(PPSPrograms.PPS8));
			m_ConfigurationDir = ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetProgramDataDir(PPSDataType.Configuration);
		}

		/// <summary>
		/// Gets the singlton instance
		/// </summary>
		public static IntegrityCheckerOld Instance
		{
			get
			{
				if (instance == null)
				{
					lock (syncRoot)
					{
						// Re-checked inside the lock, so a thread that waited on the lock does not
						// build a second instance.
						if (instance == null)
						{
							instance = new IntegrityCheckerOld();
						}
					}
				}

				return instance;
			}
		}

		public void ExecuteIntegrityCheck()
		{
			foreach (var user in m_Users)
			{
				UserCheck(user);
			}
		}

		private void UserCheck(IUser user)
		{
			// The taxi check receives the whole user, while the other five checks receive only the
			// user's CurrentAccount.
			MTaxiCSVAdapter.IntegrityCheck(m_TemplateDir.Name, m_ConfigurationDir.Name, user);
			MRaimSettingsCSVAdapter.IntegrityCheck(m_TemplateDir.Name, m_ConfigurationDir.Name, user.CurrentAccount);
			MCrewCSVAdapter.IntegrityCheck(m_TemplateDir.Name, m_ConfigurationDir.Name, user.CurrentAccount);
			BorderIntersectionPermitsCSVAdapter.IntegrityCheck(m_TemplateDir.Name, m_ConfigurationDir.Name, user.CurrentAccount);
			MFuelStatisticsCsvAdapter.IntegrityCheck(m_TemplateDir.Name, m_ConfigurationDir.Name, user.CurrentAccount);
			MCSVFuelPolicySpecificationAdapter.IntegrityCheck(m_TemplateDir.Name, m_ConfigurationDir.Name, user.CurrentAccount);
		}
	}
}
