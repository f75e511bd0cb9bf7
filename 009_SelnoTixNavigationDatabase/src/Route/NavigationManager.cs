/*
 * Loads navigation data once through SqlReader.ImportAll, wraps it in a NavigationRepository and
 * builds a NavigationHandler on that repository, then answers route and procedure queries by
 * passing them to the handler. The SID, STAR and approach lookups each build a key from the
 * departure and destination identifiers and read the matching collection from the procedure
 * specifier for that key. The airport-based overloads reduce to the identifier-based ones.
 */
using SelnoTix.NavigationDatabase.Route;
using System;
using System.Collections.Generic;
using SelnoTix.NavigationDatabase;

using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASGeometry;
using SelnoTix.Utility.ASUnits;

using Microsoft.SqlServer.Types;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Route;
using SelnoTix.NavigationDatabase.Foundation;
using SelnoTix.NavigationDatabase.Interfaces;



namespace SelnoTix.NavigationDatabase.Route
{
    public class NavigationManager : INavigationManager
    {
        private Guid m_UniqueId;

        /// <summary>
        /// All data is imported before the repository is built, and the handler needs the finished
        /// repository, so these steps must stay in this order; constructing a manager therefore
        /// performs the full database read.
        /// </summary>
        public NavigationManager(string connectionString)
        {
            // Each instance gets a new identifier, so two managers built from the same connection
            // string still report different UniqueId values.
            m_UniqueId = Guid.NewGuid();
            ConnectionString = connectionString;
            SqlReader sqlReader = new SqlReader(connectionString);
            sqlReader.ImportAll();
            this.Repository = new NavigationRepository( sqlReader);
            this.NavigationHandler = new NavigationHandler(this.Repository);
        }

        public string ConnectionString { get; }
        public NavigationRepository Repository { get; protected set; }

        /// <summary>
        /// The setter is public, so assigning another handler redirects every query method below to
        /// it.
        /// </summary>
        public NavigationHandler NavigationHandler { get; set; }

        public Guid UniqueId { get { return this.m_UniqueId; } }

        public Route CreateRoute(string atcRoute, string departureAirportIdentifier, string destinationAirportIdentifier,
            Dictionary<string, List<string>> noUseSids, Dictionary<string, List<string>> noUseStars,
            IESIDSTARCalculationSpecification sidStarCalculationSpecification)
        {
            return this.NavigationHandler.CreateRoute(atcRoute, departureAirportIdentifier,
                     destinationAirportIdentifier, noUseSids, noUseStars, sidStarCalculationSpecification);

        }

        public bool IsSIDSTARValidForRunway(ESIDSTAR sidStar, ERunway runway)
        {
            return this.NavigationHandler.IsSIDSTARValidForRunway(sidStar, runway);
        }

        public bool IsSIDSTARValidForRunway(ESIDSTAR sidStar, string runwayIdentifier)
        {
            return this.NavigationHandler.IsSIDSTARValidForRunway(sidStar, runwayIdentifier);
        }
        public List<ISidStarWrapper> GetSidCollection(IAirport departureAirport, IAirport destinationAirport)
        {
            // A null airport passes a null identifier on instead of throwing here.
            return GetSidCollection(departureAirport?.Identifier, destinationAirport?.Identifier);
        }

        public List<ISidStarWrapper> GetSidCollection(string departureAirportIdentifier, string destinationAirportIdentifier)
        {
            // The same departure and destination pair yields the same key, so the SID, STAR and
            // approach methods all read from one procedure specifier.
            return this.NavigationHandler.GetProcedureSpecifier(this.NavigationHandler.GetProcedureSpecifierkey(departureAirportIdentifier, destinationAirportIdentifier)).SidCollection;
        }

        public List<ISidStarWrapper> GetStarCollection(IAirport departureAirport, IAirport destinationAirport)
        {
            return GetStarCollection(departureAirport?.Identifier, destinationAirport?.Identifier);
        }

        public List<ISidStarWrapper> GetStarCollection(string departureAirportIdentifier, string destinationAirportIdentifier)
        {
            return this.NavigationHandler.GetProcedureSpecifier(this.NavigationHandler.GetProcedureSpecifierkey(departureAirportIdentifier, destinationAirportIdentifier)).StarCollection;
        }

        public List<ISidStarWrapper> GetApproachCollection(IAirport departureAirport, IAirport destinationAirport)
        {
            return GetApproachCollection(departureAirport?.Identifier, destinationAirport?.Identifier);
        }

        public List<ISidStarWrapper> GetApproachCollection(string departureAirportIdentifier, string destinationAirportIdentifier)
        {
            return this.NavigationHandler.GetProcedureSpecifier(this.NavigationHandler.GetProcedureSpecifierkey(departureAirportIdentifier, destinationAirportIdentifier)).ApproachCollection;
        }
    }
}
