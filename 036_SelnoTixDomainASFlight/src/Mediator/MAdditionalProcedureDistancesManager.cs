/*
 * Serves additional procedure distances for the current user, handing every lookup, update and
 * delete to an XML-backed adapter whose directory is resolved from the user's current account when
 * the manager is built. Recalculate walks a flight specification's main, ALT1, ALT2 and DALT
 * routes. For each route's SID and STAR it looks up a stored distance keyed by airport, procedure
 * identifier, runway identifier and the identifier of the last path point. The first match is
 * written onto the procedure's AdditionalDistance, and no match sets it to null. Procedures that
 * are undefined or missed approaches, or that lack an airport, runway, identifier or path, are
 * left unchanged.
 */
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Domain.ASFlight.Entity.AdditionalProcedureDistance;
using SelnoTix.Domain.ASFlight.Mediator.Adapters.AdditionalProcedureDistance;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.AirportProcedure;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.ManagerRepository;
using SelnoTix.Domain.ASLocation;
using SelnoTix.Domain.ASLocation.Locator;
using SelnoTix.Domain.ASMediator;
using SelnoTix.Domain.ASMediator.Managers;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Route;
using ASInterfaces.ManagerInterfaces;
using ASInterfaces.UserInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.NavigationDatabase.Route;

namespace SelnoTix.Domain.ASFlight.Mediator
{
    public class MAdditionalProcedureDistancesManager : MBaseUserManager<string, AdditionalProcedureDistance>, IMAdditionalProcedureDistancesManager
    {
        private static ASLog s_Log = ASLogManager.Instance.GetLogger(typeof(MAdditionalProcedureDistancesManager));

        private readonly IMAdditionalProcedureDistanceAdapter m_Adapter;

        /// <summary>
        /// The owner argument is not kept. Only the user goes to the base class, and base(user)
        /// runs before this body, so User is set before getAdapter reads User.CurrentAccount.
        /// </summary>
        internal MAdditionalProcedureDistancesManager(IUserSpecificManagersRepository owner, IUser user) : base(user)
        {
            m_Adapter = getAdapter();
        }

        public static MAdditionalProcedureDistancesManager CreateManagerInstance(IUserSpecificManagersRepository owner)
        {
            return new MAdditionalProcedureDistancesManager(owner, owner.User);
        }

        public IEnumerable<IAdditionalProcedureDistance> GetAdditionalProcedureDistances(IAirport airport, string procedureIdentifier, IRunway runway, string pointIdentifier)
        {
            return m_Adapter.GetAdditionalProcedureDistances(airport, procedureIdentifier, runway, pointIdentifier);
        }

        /// <summary>
        /// Takes the runway as its identifier string. UpdateAdditionalProcedureDistance calls this
        /// overload with the procedure's RunwayIdentifier.
        /// </summary>
        public IEnumerable<IAdditionalProcedureDistance> GetAdditionalProcedureDistances(IAirport airport, string procedureIdentifier, string runway, string pointIdentifier)
        {
            return m_Adapter.GetAdditionalProcedureDistances(airport, procedureIdentifier, runway, pointIdentifier);
        }

        public IEnumerable<IAdditionalProcedureDistance> GetAdditionalProcedureDistancesForAirport(IAirport airport)
        {
            return m_Adapter.GetAdditionalProcedureDistancesForAirport(airport);
        }

        public IEnumerable<IAdditionalProcedureDistance> GetAllAdditionalProcedureDistances()
        {
            return m_Adapter.GetAllAdditionalProcedureDistances();
        }

        public void DeleteAdditionalDistance(IAdditionalProcedureDistance item)
        {
            m_Adapter.DeleteAdditionalDistance(item);
        }

        public void UpdateAdditionalDistance(IAirport airport, string procedureIdentifier, IRunway runway, string pointIdentifier, double distance)
        {
            m_Adapter.UpdateAdditionalDistance(airport, procedureIdentifier, runway, pointIdentifier, distance);
        }

        private IMAdditionalProcedureDistanceAdapter getAdapter()
        {
            // Resolves the account's default location through the locator singleton and casts the
            // result to MDirectoryAddress for its Path. If the resolved location is of any other
            // type, the cast throws during construction.
            return new MAdditionalProcedureDistanceXMLAdapter(((MDirectoryAddress) ((MLocator) MAdditionalProcedureDistanceLocator.Instance).ResolveLocation(MAdditionalProcedureDistancesDefaultLocation.Create(User.CurrentAccount))).Path, User);
        }

        /// <summary>
        /// Each non-null route is handled on its own, in the order main, ALT1, ALT2, DALT. Any
        /// other IEFlightSpecification implementation returns without changing anything.
        /// </summary>
        public void Recalculate(IEFlightSpecification iFlightSpec)
        {
            var flightSpec = iFlightSpec as FlightSpecification.EFlightSpecification;
            if (flightSpec == null)
            {
                return;
            }

            if (flightSpec.FlightRoute != null)
            {
                UpdateAdditionalProcedureDistances(flightSpec.FlightRoute);
            }

            if (flightSpec.ALT1Route != null)
                UpdateAdditionalProcedureDistances(flightSpec.ALT1Route);

            if (flightSpec.ALT2Route != null)
                UpdateAdditionalProcedureDistances(flightSpec.ALT2Route);

            if (flightSpec.DALTRoute != null)
                UpdateAdditionalProcedureDistances(flightSpec.DALTRoute);
        }

        /// <summary>
        /// Only SID and STAR are updated. Any other IEFlightRoute implementation is skipped
        /// silently.
        /// </summary>
        private void UpdateAdditionalProcedureDistances(IEFlightRoute flightRoute)
        {
            var route = flightRoute as ASRoute.EFlightRoute;
            if (route == null)
            {
                return;
            }

            if (route.SID != null)
            {
                UpdateAdditionalProcedureDistance(route.SID);
            }

            if (route.STAR != null)
            {
                UpdateAdditionalProcedureDistance(route.STAR);
            }
        }

        private void UpdateAdditionalProcedureDistance(ISidStarWrapper airportProcedure)
        {
            if (airportProcedure == null)
            {
                return;
            }

            // Missed approaches are excluded both by wrapper type and by the MISAP type, so a
            // procedure carrying either marker keeps its current AdditionalDistance.
            if (airportProcedure.SimpleType == ESIDSTAR.SIDOrSTAR.Undefined || airportProcedure is IMissedApproachWrapper || airportProcedure.Type == ESIDSTAR.SIDSTARType.MISAP)
            {
                return;
            }

            if (airportProcedure.Airport == null)
            {
                return;
            }

            var runway = airportProcedure.RunwayIdentifier;
            if (string.IsNullOrEmpty(runway))
            {
                return;
            }

            if (string.IsNullOrEmpty(airportProcedure.Identifier))
            {
                return;
            }

            if (airportProcedure.Path == null || !airportProcedure.Path.Any())
            {
                return;
            }

            // The lookup key uses the final point of the path, so the same procedure and runway
            // ending at a different point matches a different stored entry.
            var lastPointIdentifier = airportProcedure.Path.LastPoint().Identifier;
            
            var additionalDistances = GetAdditionalProcedureDistances(airportProcedure.Airport,
                airportProcedure.Identifier, (string) runway, lastPointIdentifier).ToList();

            // With no match the distance is cleared, so a value from an earlier recalculation does
            // not remain. With several matches, only the first in adapter order is used.
            if (additionalDistances == null || !additionalDistances.Any())
            {
                airportProcedure.AdditionalDistance = null;
                return;
            }

            airportProcedure.AdditionalDistance = additionalDistances.First().Distance;
        }
    }
}
