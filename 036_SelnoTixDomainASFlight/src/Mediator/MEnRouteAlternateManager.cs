/*
 * Supplies en-route alternate airports for a flight specification from CSV data located for the
 * user's current account, and uses them to check or fill the specification's ERAAirport. A matcher
 * built from the adapter's alternate entries is cached and reused by GetEnRouteAlternateAirports.
 * When the adapter raises DataChanged, the adapter is recreated and the cache dropped, so the next
 * lookup rebuilds the matcher. IsEnRouteAlternateValid and Recalculate apply similar gating: both
 * airports, a route, reduced contingency fuel, and the user or aircraft setting. Both then pool
 * the proposal airports and filter them through the caller's IEERAHandler.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.ManagerRepository;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using ASInterfaces.UserInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Domain.ASLocation.Locator;
using SelnoTix.Domain.ASLocation;
using SelnoTix.Domain.ASFlight.Entity.EnRouteAlternate;
using SelnoTix.Domain.ASFlight.Mediator.Adapters.EnRouteAlternate;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using ASConfiguration;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;

namespace SelnoTix.Domain.ASFlight.Mediator
{
    public class MEnRouteAlternateManager : SelnoTix.Domain.ASMediator.Managers.MBaseUserManager<string, IAirport>, IMEnRouteAlternateManager
    {
        /// <summary>
        /// CSV-backed source of alternate entries; it is replaced each time its data changes.
        /// </summary>
        private IMEnRouteAlternateAdapter m_Adapter;
        /// <summary>
        /// Lazily built matcher over the adapter's entries; null means it must be rebuilt on the
        /// next lookup.
        /// </summary>
        private EEnRouteAlternateMatcher m_StdMatcher;
        /// <summary>
        /// Read once at construction and may be null, in which case only the aircraft's
        /// UseEnRouteAlternate flag can enable ERA handling.
        /// </summary>
        private IUserSettings m_UserSettings;

        /// <summary>
        /// owner is not stored; the user settings and the adapter are obtained once here.
        /// </summary>
        internal MEnRouteAlternateManager(IUserSpecificManagersRepository owner, IUser user) : base(user)
        {
            this.m_UserSettings = EApplication.UserInstance(user).UserSettings;
            this.m_Adapter = this.getAdapter();
        }

        /// <summary>
        /// A fresh adapter is loaded and the matcher cleared, so the next
        /// GetEnRouteAlternateAirports builds it from the new entries rather than the old ones.
        /// </summary>
        private void userDataAdapter_DataChanged(object sender, EventArgs e)
        {
            this.m_Adapter = this.getAdapter();
            m_StdMatcher = null;
        }

        /// <summary>

        /// Method used by Managers repository to instantiate this particular type of manager.

        /// </summary>

        /// <param name="owner">ManagersRepository by whom this manager is owned.</param>

        /// <returns>A valid Manager instance.</returns>

        public static IMEnRouteAlternateManager CreateManagerInstance(IUserSpecificManagersRepository owner)
        {
            return new MEnRouteAlternateManager(owner, owner.User);
        }

        /// <summary>
        /// Returns the matcher's proposals for the flight; a spec that is not an
        /// EFlightSpecification reaches the matcher as null.
        /// </summary>
        public IEnumerable<IEEnRouteAlternateProposal> GetEnRouteAlternateAirports(IEFlightSpecification flightSpec)
        {
            // Built on first use and kept until DataChanged resets it, so repeated calls do not
            // reread the adapter.
            if (m_StdMatcher == null)
            {
                m_StdMatcher = new EEnRouteAlternateMatcher(this.m_Adapter.GetEnRouteAlternates());
            }
            
            return m_StdMatcher.GetEnRouteAlternates(flightSpec as EFlightSpecification);
        }

        /// <summary>
        /// Returns -1 when ERA checking does not apply or an accepted alternate was found,
        /// otherwise the total number of ERA entries. Example: with 5 entries, ERA enabled and no
        /// proposal airport accepted by the handler, the result is 5; with 0 entries or reduced
        /// contingency fuel it is -1. The spec is cast without a null check, so an
        /// EFlightSpecification is expected.
        /// </summary>
        public int IsEnRouteAlternateValid(IEFlightSpecification iFlightSpec, SelnoTix.Domain.ASInterfaces.EntityInterfaces.IEERAHandler iERAHandler)
        {
            int valid = -1; // If nothing is wrong
            int totalERACount = m_Adapter.GetEnRouteAlternates().Count(); // total ERA Count
            EFlightSpecification flightSpecification = iFlightSpec as EFlightSpecification;
            if ((flightSpecification.DepartureAirport != null) && (flightSpecification.DestinationAirport != null) && flightSpecification.HasRoute
                && !flightSpecification.IsReducedContingencyFuel && totalERACount > 0)
            {
                // Precedence makes this (settings present and enabled) or (aircraft enabled), so
                // the aircraft flag alone is enough.
                if (m_UserSettings != null && m_UserSettings.UseEnRouteAlternate || (flightSpecification.Aircraft.UseEnRouteAlternate))
                {
                    // Failure is assumed, reported as the entry count, until an accepted airport
                    // proves otherwise.
                    valid = totalERACount;

                    IEnumerable<IEEnRouteAlternateProposal> eraProposals = GetEnRouteAlternateAirports(flightSpecification);

                    // Airports from every proposal are pooled, skipping proposals whose
                    // AlternateAirports is null.
                    if (eraProposals.Count() > 0)
                    {
                        List<IAirport> eraAirport = new List<IAirport>();
                        foreach (IEEnRouteAlternateProposal eraProposal in eraProposals)
                        {
                            if (eraProposal.AlternateAirports != null)
                            {
                                foreach (IAirport airport in eraProposal.AlternateAirports)
                                {
                                    eraAirport.Add(airport);
                                }
                            }
                        }

                        // Once airport has found from ERAMatcher, check it with Main ERA Airport list
                        List<IAirport> eraAirports = iERAHandler.GetUserERAAirports(eraAirport).ToList();
                        // A single airport left after the handler's filtering is enough to clear
                        // the failure.
                        if (eraAirports.Count() > 0)
                        {
                            // If all OK
                            valid = -1;
                        }
                    }
                }
            }

            return valid;
        }

        /// <summary>
        /// Sets ERAAirport to the first suitable alternate. It returns without change for input
        /// that is not an EFlightSpecification, for missing airports or route, or when ERA is
        /// disabled. No branch clears an existing ERAAirport, so an earlier value stays when
        /// nothing is found.
        /// </summary>
        public void Recalculate(IEFlightSpecification iFlightSpec, IEERAHandler iERAHandler)
        {
            EFlightSpecification flightSpecification = iFlightSpec as EFlightSpecification;
            if (flightSpecification == null)
            {
                return;
            }


            if ((flightSpecification.DepartureAirport != null) && (flightSpecification.DestinationAirport != null) && (flightSpecification.HasRoute))
            {
                // Unlike IsEnRouteAlternateValid, reduced contingency fuel is allowed here when
                // its RcfSettings mark the flight as an ERA flight.
                if (flightSpecification.IsReducedContingencyFuel == false ||
                    (flightSpecification.IsReducedContingencyFuel && flightSpecification.RcfSettings != null && flightSpecification.RcfSettings.IsRCFERAFlight))
                {
                    List<IAirport> eraAirports = null;
                    if (m_UserSettings != null && m_UserSettings.UseEnRouteAlternate || (flightSpecification.Aircraft.UseEnRouteAlternate))
                    {
                        // With ERA entries, the airport comes from matcher proposals filtered by
                        // the handler; with none, it falls back to the handler's own ERA airport
                        // list.
                        if (m_Adapter.GetEnRouteAlternates().Count() > 0)
                        {
                            IEnumerable<IEEnRouteAlternateProposal> eraProposals = GetEnRouteAlternateAirports(flightSpecification);
                            if (eraProposals.Count() > 0)
                            {
                                List<IAirport> eraAirport = new List<IAirport>();
                                foreach (IEEnRouteAlternateProposal eraProposal in eraProposals)
                                {
                                    if (eraProposal.AlternateAirports != null)
                                    {
                                        foreach (IAirport airport in eraProposal.AlternateAirports)
                                        {
                                            eraAirport.Add(airport);
                                        }
                                    }
                                }

                                // Once airport has found from ERAMatcher, check it with Main ERA Airport list
                                eraAirports = iERAHandler.GetUserERAAirports(eraAirport).ToList();
                                // A flight already flagged IsERAFlight keeps its assigned airport;
                                // the lookup still runs but its result is not stored.
                                if (!flightSpecification.IsERAFlight)
                                {
                                    if (eraAirports.Count() > 0)
                                    {
                                        flightSpecification.ERAAirport = eraAirports.FirstOrDefault();
                                    }
                                }
                            }
                        }
                        else
                        {
                            // The same IsERAFlight guard applies to the fallback list.
                            if (!flightSpecification.IsERAFlight)
                            {
                                List<IAirport> listOfERAAirports = iERAHandler.GetERAAirports("").ToList();
                                if (listOfERAAirports.Count() > 0)
                                {
                                    flightSpecification.ERAAirport = listOfERAAirports.FirstOrDefault();
                                }
                            }
                        }
                    }
                }
            }

        }

        /// <summary>
        /// Resolves the current account to a directory and opens the CSV adapter on it; this runs
        /// at construction and again on every DataChanged.
        /// </summary>
        private IMEnRouteAlternateAdapter getAdapter()
        {
            IMEnRouteAlternateAdapter adapter = null;
            MLocator locator = new MStandardAlternateLocator();
            MDirectoryAddress address = (MDirectoryAddress)locator.ResolveLocation(MStandardAlternateDefaultLocation.Create(User.CurrentAccount));
            adapter = new MEnRouteAlternateCSVAdapter(address.Path, this.User) as IMEnRouteAlternateAdapter;
            // Only adapters implementing IMUserDataAdapter report changes; with any other adapter,
            // the cached matcher is never invalidated.
            IMUserDataAdapter userDataAdapter = adapter as IMUserDataAdapter; 
            if (userDataAdapter != null)
            {
                userDataAdapter.DataChanged += userDataAdapter_DataChanged;
            }
            return adapter;
        }
    }
}
