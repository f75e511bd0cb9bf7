/*
 * Loads air traffic control remarks from the semicolon-separated file "rmk18.csv" in a given
 * directory and maps each row to an EATCRemarks entity. Navigation, airport and aircraft data are
 * bound to the user and to the moment of construction. GetATCRemarks reads the file once and
 * caches the rows. A file-change reload strategy empties that cache and raises DataChanged, so the
 * next call reads the file again. Two FIR columns are turned into airspace lists by matching
 * identifiers against the navigation database. Clean releases the aircraft repository, the cache
 * and the reload subscription.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Domain.ASFlight.Entity.FlightATCRemarks;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.DataReload;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.DataReloadStrategies;
using SelnoTix.Foundation.PelroVo;
using SelnoTix.NavigationDatabase;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.NavigationDatabase.Route;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASIoUtility;

namespace SelnoTix.Domain.ASFlight.Mediator.Adapters.ATCRemarks
{
	public class MATCRemarksCSVAdapter : IMATCRemarksAdapter, IMUserDataAdapter
	{
		private ASLog m_log = ASLogManager.Instance.GetLogger(typeof(MATCRemarksCSVAdapter));

		private IAirportManager airportManagerInstance;
		private IMAircraftRepository aircraftRepo;
		private NavigationManager navManager;
		private ASFileName csvPath;

		/// <summary>
		/// Taken once in the constructor, so navigation and airport data reflect the instant the
		/// adapter was built, however long it lives.
		/// </summary>
		private DateTime NavDataDateTime;

		private const string m_Filename = "rmk18.csv";

		private List<EATCRemarks> m_ATCRemarks;

		public MATCRemarksCSVAdapter(string dirPath, global::ASInterfaces.UserInterfaces.IUser user)
		{
			NavDataDateTime = DateTime.UtcNow;

			aircraftRepo = ASConfiguration.EApplication.UserInstance(user).AircraftManager.GetAircraftRepository();
			navManager = NavigationDataManagerAccessor.Instance(NavDataDateTime, true);
			airportManagerInstance = Airport.AirportManager.GetInstance(NavDataDateTime, user);
			m_ATCRemarks = new List<EATCRemarks>();

			// Joined with a backslash, so dirPath is expected without a trailing separator.
			csvPath = new ASFileName(string.Format("{0}\\{1}", dirPath, m_Filename));

			// A missing file is fatal at construction, so no instance exists without the file
			// having been present at that moment.
			if (!csvPath.Exists)
			{
				throw new ASFlightException(string.Format("{0} not found, path was: {1}", m_Filename, csvPath.Name), SelnoTix.Utility.ASErrorHandling.SeverityLevel.FatalError);
			}

			// Watches the CSV file, and the handler below ties file edits to the cache and to
			// DataChanged.
			ReloadStrategy = new MFileChangedDataReloadStrategy(csvPath);
			ReloadStrategy.DataChanged += ReloadStrategy_DataChanged;
		}

		public event EventHandler DataChanged;

		protected virtual void OnDataChanged(EventArgs e)
		{
			if (DataChanged != null)
			{
				DataChanged(this, e);
			}
		}

		void ReloadStrategy_DataChanged(object sender, EventArgs e)
		{
			// Emptying the list is what makes the next GetATCRemarks call read the file again,
			// because an empty list means not loaded.
			m_ATCRemarks.Clear();
			OnDataChanged(new EventArgs());
		}

		public IMDataReloadStrategy ReloadStrategy { get; set; }

		public IEnumerable<EATCRemarks> GetATCRemarks()
		{
			// An empty cache also results when the file holds no data rows, in which case the file
			// is parsed again on every call.
			if (m_ATCRemarks.Count == 0) //Do not load remarks more than once
			{
				var csvMap = createCsvMapping();

				var mappedColumns = csvMap.GetHeaders().Count();

				var expectedColumns = 12;
				// Guards the mapping built below, which must cover columns 0 through 11.
				if (mappedColumns != expectedColumns)
				{
					throw new Exception(string.Format("'{0}' -  Missing columns - Mapped '{1}' - Expected '{2}'", m_Filename, mappedColumns, expectedColumns));
				}

				// Replaces the cached list with a fresh read using ';' as the separator.
				m_ATCRemarks = ASCSVHelper.readCsvFile<EATCRemarks>(csvPath.Name, csvMap, ';', false);
			}

			return m_ATCRemarks;
		}

		private CsvMapper<EATCRemarks> createCsvMapping()
		{

			var airportConverter = new MGenericConverter<IAirport>((str) =>
			{
				IAirport result = null;
				if (!string.IsNullOrWhiteSpace(str))
				{
					result = airportManagerInstance.GetAirportByICAO(str.ToUpperInvariant());
				}
				return result;
			}, (airport) => { return airport.Identifier; });

			var aircraftConverter = new MGenericConverter<IEAircraft>((str) =>
			{
				IEAircraft result = null;
				if (!string.IsNullOrWhiteSpace(str))
				{
					result = aircraftRepo.GetAircraft(str.ToUpperInvariant());
				}
				return result;
			}, aircraft => { return aircraft.Name; });

			// Turns a FIR cell into airspaces: "EDGG LF" yields the airspace with identifier EDGG
			// plus every airspace whose identifier starts with "LF"; a blank cell yields an empty
			// list, not null.
			MGenericConverter<List<IEAirspace>> firConverter = new MGenericConverter<List<IEAirspace>>((str) =>
			{
				var result = new List<IEAirspace>();

				if (!string.IsNullOrWhiteSpace(str))
				{
					str = str.ToUpperInvariant();

					// Splits on single spaces, so two spaces in a row produce an empty token that
					// falls through to the warning branch.
					var split = str.Split(" ".ToCharArray());
					foreach (var singleIdentifier in split)
					{
						// Four characters are treated as a full identifier and need an exact
						// match.
						if (singleIdentifier.Length == 4)
						{
							var fir = GetFir(singleIdentifier);
					
							if (fir != null)
							{
								result.Add(fir);
							}
							else
							{
								m_log.Info(string.Format("Could not find specieied fir: {0}",str));
							}
						}
						else if (singleIdentifier.Length > 0 && singleIdentifier.Length < 4)
						{
							// One to three characters act as a prefix, for example "ED" adds every
							// airspace beginning with ED.
							var firs = GetAllFirsStartingWith(singleIdentifier);

							if (firs.Any())
							{
								result.AddRange(firs);
							}
							else
							{
								m_log.Info(string.Format("Could not find any firs matching: {0}",str));
							}
						}
						else
						{
							// Reached for empty tokens and for tokens longer than four characters;
							// the token is skipped.
							m_log.Warning(string.Format("Found invalid string {0}",str));
						}
					}
				}

				return result;
			}, (list) =>
			{
				// Writes each identifier followed by a space, so EDGG and EDMM become "EDGG EDMM "
				// with a trailing space.
				var str = new System.Text.StringBuilder();

				foreach (var fir in list)
				{
                    str.Append(fir.AirspaceIdentifier + " ");
				}

				return str.ToString();
			});

			var mapper = new CsvMapper<EATCRemarks>();
			mapper.SetMapping(0, rmk => rmk.FltNumber);
			mapper.SetMapping(1, rmk => rmk.DepartureAirportIdentifier);
			mapper.SetMapping(2, rmk => rmk.DestinationAirportIdentifier);
			mapper.SetMapping(3, rmk => rmk.Weekdays);
			mapper.setConverter(3, ASCSVHelper.WeekDaysConverter);
			mapper.SetMapping(4, rmk => rmk.FromTime);
			mapper.setConverter(4, ASCSVHelper.DateTimeConverter);
			mapper.SetMapping(5, rmk => rmk.ToTime);
			// ToTime uses a different converter from FromTime, the end-of-day variant.
			mapper.setConverter(5, ASCSVHelper.DateTimeEndOfDateConverter);
			mapper.SetMapping(6, rmk => rmk.ToFIR);
			mapper.setConverter(6, firConverter);
			mapper.SetMapping(7, rmk => rmk.OverFIR);
			mapper.setConverter(7, firConverter);
			mapper.SetMapping(8, rmk => rmk.NotInUse);
			mapper.SetMapping(9, rmk => rmk.TypeOfFlight);
			mapper.SetMapping(10, rmk => rmk.Only);
			mapper.SetMapping(11, rmk => rmk.ATCRemark);
			return mapper;
		}

		private IEnumerable<IEAirspace> GetAllFirsStartingWith(string firIdentifier)
		{
			// Returns a lazy query, so the caller's Any and AddRange each scan the airspaces.
			return navManager.Repository.Airspaces.Where(a => a.AirspaceIdentifier.StartsWith(firIdentifier));
		}

		private IEAirspace GetFir(string firIdentifier)
		{
			// Exact, case-sensitive match; null when no airspace has that identifier.
			return navManager.Repository.Airspaces.FirstOrDefault(a => a.AirspaceIdentifier==firIdentifier);
		}

		public void Clean()
		{
			if (aircraftRepo != null)
			{
				aircraftRepo.Clean();
			}
			if (m_ATCRemarks != null)
			{
				m_ATCRemarks.Clear();
			}
			// Unsubscribes before cleaning the strategy, so no later file event clears the cache
			// or raises DataChanged.
			ReloadStrategy.DataChanged -= ReloadStrategy_DataChanged;
			ReloadStrategy.Clean();
		}
	}
}
