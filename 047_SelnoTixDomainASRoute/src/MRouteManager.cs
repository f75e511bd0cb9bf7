/*
 * Gives one user access to route sources: company and standard route repositories built lazily and
 * cached per location, plus generators for CFMU, US, recently filed and optimized routes whose
 * results are wrapped as legacy routes. Company routes looked up by user go through the shared
 * company routes editor manager, are turned into flight routes, stamped with their packed FMS
 * identifier and filtered by the requested route name. SelectShortestCompanyRoute then picks one
 * route from a list by that name or by shortest distance. Clean empties the caches and drops the
 * CFMU generator.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Domain.ASInterfaces;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.LogicInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.ManagerRepository;
using SelnoTix.Domain.ASLocation;
using SelnoTix.Domain.ASLocation.Locator;
using SelnoTix.Domain.ASMediator;
using SelnoTix.Domain.ASMediator.Managers;
using SelnoTix.Domain.ASNAV;
using SelnoTix.Domain.ASRoute.Entity;
using SelnoTix.Domain.ASRoute.ExtentionMethods;
using SelnoTix.Domain.ASRoute.FlightRouteController;
using SelnoTix.Domain.ASRoute.Mediator;
using SelnoTix.Domain.ASRoute.Mediator.Adapters;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.NavigationDatabase.Route;
using SelnoTix.Utility.ASErrorHandling;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.ASRoute
{
	public class MRouteManager : MBaseUserManager<string, ELegacyRoute>, global::ASInterfaces.ManagerInterfaces.IMRouteManager
	{
		/// <summary>
		/// Caches keyed by location; the shown code only adds missing entries and Clean clears
		/// them.
		/// </summary>
		private Dictionary<MLocation, IMRouteRepository> m_RepositoryMap;
		private Dictionary<MLocation, MCompanyRouteRepository> m_CompanyRouteRepositoryMap;
		private Dictionary<MLocation, MStandardRouteRepository> m_StandardRouteRepositoryMap;
		private CFMURoutesGenerator m_CFMURoutesGenerator;
		private USRoutesGenerator m_USRoutesGenerator;
		private RecentlyFiledRoutesGenerator m_RecentlyFiledRoutesGenerator;
		private MOptimizedRouteGenerator m_OptimizedRoutesGenerator;

		#region Constructor

		internal MRouteManager(IUserSpecificManagersRepository owner, IUser user) : base(user)
		{
			m_RepositoryMap = new Dictionary<MLocation, IMRouteRepository>();
			m_CompanyRouteRepositoryMap = new Dictionary<MLocation, MCompanyRouteRepository>();
			m_StandardRouteRepositoryMap = new Dictionary<MLocation, MStandardRouteRepository>();
			m_CFMURoutesGenerator = new CFMURoutesGenerator(ref user);
			m_USRoutesGenerator = new USRoutesGenerator();
			m_OptimizedRoutesGenerator = new MOptimizedRouteGenerator();
			m_RecentlyFiledRoutesGenerator = new RecentlyFiledRoutesGenerator();
		}

		public static MRouteManager CreateManagerInstance(IUserSpecificManagersRepository owner)
		{
			return new MRouteManager(owner, owner.User);
		}

		/// <summary>
		/// Skips the per-location cache; the shared editor manager supplies the repository for the
		/// given user.
		/// </summary>
		public MCompanyRouteRepository GetCompanyRouteRepository(IUser user)
		{
			return CompanyRoutesEditorManager.Instance.GetCompanyRouteRepository(user);
		}

		public MCompanyRouteRepository GetCompanyRouteRepository(MLocation location)
		{
			// On first use of a location the locator resolves it, an adapter is built for it and
			// this manager's User, and the repository is cached, so later calls return the same
			// instance.
			var l = location;
			if (!m_CompanyRouteRepositoryMap.ContainsKey(l))
			{
				IMRouteFoundationAdapter adapter =
					MCompanyRouteAdapterFactory.GetAdapter(
						CompanyRouteLocator.Instance.ResolveLocation(l), User);
				m_CompanyRouteRepositoryMap.Add(l, new MCompanyRouteRepository(adapter));
			}

			return m_CompanyRouteRepositoryMap[l];
		}

		public MStandardRouteRepository GetStandardRouteRepository(MLocation location)
		{
			var l = location;
			// Same lazy caching as company routes, but the adapter depends only on the resolved
			// location.
			if (!m_StandardRouteRepositoryMap.ContainsKey(l))
			{
				IMRouteFoundationAdapter adapter =
					MStandardRouteAdapterFactory.GetAdapter(
						StandardRouteLocator.Instance.ResolveLocation(l));
				m_StandardRouteRepositoryMap.Add(l, new MStandardRouteRepository(adapter));
			}

			return m_StandardRouteRepositoryMap[l];
		}

		#endregion Constructor

		#region Methods

		public override void Clean()
		{
			m_CFMURoutesGenerator = null;

			// Each cached company repository is cleaned before the map is cleared, since clearing
			// first would lose the references.
			if (m_CompanyRouteRepositoryMap != null)
				foreach (var entry in m_CompanyRouteRepositoryMap)
				{
					entry.Value.Clean();
				}

			if (m_CompanyRouteRepositoryMap != null) m_CompanyRouteRepositoryMap.Clear();
			if (m_RepositoryMap != null) m_RepositoryMap.Clear();
			if (m_StandardRouteRepositoryMap != null) m_StandardRouteRepositoryMap.Clear();
			base.Clean();
		}

		public List<IELegacyRoute> GetCFMURoutes(IAirport departureAirport, IAirport destinationAirport,
			IEAircraft aircraft, IEFlightRules flightRules, IEATCTypeOfFlight flightType, int flightlevel,
			DateTime departureTime, int maxNumberOfRoutes = 5)
		{
			try
			{
				return ELegacyRoute.CreateList(m_CFMURoutesGenerator.FindRoutes(departureAirport, destinationAirport, aircraft,
				flightRules, flightType, flightlevel, departureTime, maxNumberOfRoutes));
			}
			catch (CFMUInputRouteGenerationException cfmuGenerationException)
			{
				// Only the message of the generation error is carried into the validation
				// exception; other exceptions pass through unchanged.
				throw new ASCFMUValidationException(cfmuGenerationException.Message);
			}
		}

		public List<IELegacyRoute> GetRecentlyFiledRoutes(IRouteValidator validator, string departureAirport,
			string destinationAirport, IUser user, int flightlevel, DateTime departureTime, IEAircraft aircraft)
		{
			return
				ELegacyRoute.CreateList(m_RecentlyFiledRoutesGenerator.FindRoutes(validator, departureAirport,
					destinationAirport, user, flightlevel, departureTime, aircraft));
		}

		public List<IELegacyRoute> GetUSRoutes(IAirport DepartureAirport, IAirport DestinationAirport)
		{
			return ELegacyRoute.CreateList(m_USRoutesGenerator.FindRoutes(DepartureAirport.Identifier,
				DestinationAirport.Identifier, User));
		}

		public List<IELegacyRoute> GetOptimizedRoutes(IEFlightSpecification flightSpec)
		{
			return ELegacyRoute.CreateList(m_OptimizedRoutesGenerator.FindRoutes(flightSpec));
		}

		/// <summary>
		/// All four generic repository hooks throw NotSupportedException; this manager serves
		/// routes only through its own repositories and generators.
		/// </summary>
		protected override MGenericCompositeRepository<string, ELegacyRoute> GetCompositeRepoType()
		{
			throw new NotSupportedException();
		}

		protected override MGenericRepository<string, ELegacyRoute> instantiateRepository(IMGenericAdapter<string, ELegacyRoute> adapter)
		{
			throw new NotSupportedException();
		}

		protected override IMAdapterFactory<string, ELegacyRoute> getAdapterFacotry()
		{
			throw new NotSupportedException();
		}

		protected override IMLocator GetLocator()
		{
			throw new NotSupportedException();
		}

		/// <summary>
		/// remove all spaces, compares and returns true if the routes are equal to each other
		/// </summary>
		/// <param name="routeName"> Route name from company or std rt</param>
		/// <param name="routeNameTo"> Entered route name string by user from UI</param>
		private bool IsRouteTo(string routeName, string routeNameTo)
		{
			// Names of one character or less never match, so "Y" is always false; matching ignores
			// case and every space, so "ABC       A1" and "abc a1" both become "ABCA1".
			if (!string.IsNullOrEmpty(routeNameTo) && routeNameTo.Length > 1)
			{
				var route = routeName.ToUpper().Replace(" ", "").Trim();
				var routeTo = routeNameTo.ToUpper().Replace(" ", "").Trim();

				if (route.Equals(routeTo))
					return true;
			}

			return false;
		}

		public List<EFlightRoute> GetCompanyRoutes(IEAircraft aircraft, DateTime departureTime,
			IAirport departureAirport, IAirport destinationAirport,
			IEFlightRules flightRules, string iRouteTo, IESIDSTARCalculationSpecification sidStarCalculationSpecification,
			Dictionary<string, List<string>> noUseSids, Dictionary<string, List<string>> noUseStars, ASLog log = null)
		{
			var result = new List<EFlightRoute>();

			// Without a requested name the result is empty and no repository is read.
			if (!string.IsNullOrEmpty(iRouteTo))
			{
				var repo = GetCompanyRouteRepository(User);
				if (repo != null)
				{
					// The user-level repository is used, not the per-location cache; ToList fixes
					// the converted sequence before it is walked.
					var tempList = repo.GetRoutesForFlight(departureAirport, destinationAirport, 0, aircraft, departureTime, log).ToFlightRouteList(User, departureTime,
							departureAirport, destinationAirport, flightRules, sidStarCalculationSpecification, noUseSids, noUseStars);
					var nc = tempList.ToList();

					foreach (var flightRoute in nc)
					{
						// Entries that are not company routes are skipped; each company route has
						// its FMS identifier stored and its source set before matching.
						var companyRoute = flightRoute as ECompanyFlightRoute;
						if (companyRoute != null)
						{
							companyRoute.SetFMSId();
							companyRoute.RouteSource = ERouteSource.CompanyRouteSource;

							var toc = companyRoute.ComputedFmsId;
							// A route whose packed identifier matches the requested name becomes
							// the only result and ends the search.
							if (IsRouteTo(toc, iRouteTo))
							{
								if (result.Any())
								{
									result.Clear();
								}
								result.Add(companyRoute);
								break;
							}

							// With "Y" in any case every company route is collected, since a
							// one-letter name never matches above; any other unmatched name leaves
							// the result empty.
							if (!string.IsNullOrEmpty(iRouteTo) && iRouteTo.ToUpper().Equals("Y"))
							{
								result.Add(companyRoute);
							}
						}
					}
				}
			}
			return result;
		}

		public ECompanyFlightRoute SelectShortestCompanyRoute(List<ECompanyFlightRoute> iListOfShortestRoutes, string iRouteTo)
		{
			ECompanyFlightRoute companyShortest = null;
			// An empty requested name gives null without inspecting the list.
			if (!string.IsNullOrEmpty(iRouteTo))
			{
				companyShortest = SelectRoute(iListOfShortestRoutes, iRouteTo);
			}
			return companyShortest;
		}

		private ECompanyFlightRoute SelectRoute(List<ECompanyFlightRoute> newRoutes, string iRouteTo)
		{
			ECompanyFlightRoute shortest = null;
			// An empty list gives null and a single route is taken as is, subject to the final
			// name check.
			if (newRoutes.Any())
			{
				shortest = newRoutes.First();
				if (newRoutes.Count > 1)
				{
					ECompanyFlightRoute route = null;
					SelnoTix.Utility.ASUnits.Length.ASLength shortestDistance = null;
					foreach (var newRoute in newRoutes)
					{
						// Routes whose distance is not above zero are never chosen, so if none is
						// above zero the result is null.
						if (newRoute.RouteDistance > SelnoTix.Utility.ASUnits.Length.ASLength.Zero)
						{
							// The first name match wins over any shorter route; otherwise the
							// smallest distance so far is kept, so with distances 300 and 250 and
							// request "Y" the 250 route is returned.
							if (IsRouteTo(newRoute.ComputedFmsId, iRouteTo))
							{
								route = newRoute;
								break;
							}

							if (shortestDistance == null || newRoute.RouteDistance.SmallerThan(shortestDistance))
							{
								// found a shorter route than current one
								shortestDistance = newRoute.RouteDistance;
								route = newRoute;
							}
						}
					}
					shortest = route;
				}
			}

			// A request longer than one character returns only a matching route, so a shortest
			// route with another name becomes null; one-letter requests such as "Y" skip this
			// check.
			if (shortest != null && !string.IsNullOrEmpty(iRouteTo) && iRouteTo.Length > 1 && !IsRouteTo(shortest.ComputedFmsId, iRouteTo))
				shortest = null;

			return shortest;
		}

		#endregion Methods
	}
}
