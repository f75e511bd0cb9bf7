using System;
using System.Collections.Generic;
using System.Configuration;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.RouteOptimization.Adapters;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.RouteOptimization;
using SelnoTix.NavigationDatabase.Interfaces;
using PPSCodeVerify;

namespace SelnoTix.Domain.RouteOptimization.Mediator
{
    /// <summary>
    /// Process-wide singleton: all callers share one instance and one lazily created database
    /// adapter. The connection string is read only on first use of the adapter, not when the class
    /// loads.
    /// </summary>
    public sealed class MRouteOptimizationManager
    {
        /// <summary>
        /// The instance field contains the only instance of this class.
        /// </summary>
        /// <remarks>
        /// A one time creation of this class will occur during the first use of this class.
        /// </remarks>
        static readonly Lazy<MRouteOptimizationManager> instance = new Lazy<MRouteOptimizationManager>(() => new MRouteOptimizationManager());

        /// <summary>
        /// The adapter field is used to get entities from the database.
        /// </summary>
        /// <remarks>
        /// A one time creation will occur during the first use of this class.
        /// </remarks>
        static readonly Lazy<IOptimizedRouteAdapter> adapter = new Lazy<IOptimizedRouteAdapter>(() => new OptimizedRouteDatabaseAdapter(GetAdapterConnectionString()));

        /// <summary>
        /// Called once, from the adapter initializer. If it throws, Lazy caches the exception, so
        /// every later call through the adapter rethrows it until the process restarts.
        /// </summary>
        static string GetAdapterConnectionString()
        {
            var connectionString = ConfigurationManager.ConnectionStrings["RouteOptimization"];
            if (connectionString == null)
            {
                // Thrown when no connection string named 'RouteOptimization' is configured. The
                // name must match the configuration entry exactly.
                throw new NullReferenceException("The 'RouteOptimization' connection is missing.");
            }
            return connectionString.ConnectionString;
        }

        /// <summary>
        /// Gets the single singleton instance of this class.
        /// </summary>
        /// <value>A class instance, never <c>null</c>.</value>
        public static MRouteOptimizationManager Instance
        {
            get
            {
                return instance.Value;
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="MRouteOptimizationManager" /> class.
        /// </summary>
        private MRouteOptimizationManager()
        {
        }

        /// <summary>
        /// Get all RouteChallenges.
        /// </summary>
        /// <returns>A collection of elements.</returns>
        public IEnumerable<IERouteChallenge> GetRouteChallenges()
        { 
            // The first call to any adapter-backed method here builds the adapter and reads the
            // connection string.
            return adapter.Value.GetRouteChallenges();
        }

        /// <summary>
        /// Save the result of a flight optimization to the database.
        /// </summary>
        public int SaveResult(IEOptimizedRoute optimizedRoute)
        {
            return adapter.Value.SaveResult(optimizedRoute);
        }
        /// <summary>
        /// Mark OptimizedRoute as closed.
        /// </summary>
        /// <param name="optimizedRouteId">Id for OptimizedRoute.</param>
        /// <returns>The number of rows affected. -1 if not possible to determine.</returns>
        public int MarkAsClosed(int optimizedRouteId)
        {
            return adapter.Value.MarkAsClosed(optimizedRouteId); 
        }

        /// <summary>
        /// Mark OptimizedRoute as error.
        /// </summary>
        /// <param name="optimizedRouteId">Id for OptimizedRoute.</param>
        /// <returns>The number of rows affected. -1 if not possible to determine.</returns>
        public int MarkAsError(int optimizedRouteId)
        {
            return adapter.Value.MarkAsError(optimizedRouteId);
        }

        /// <summary>
        /// Mark OptimizedRoute as in progress. 
        /// </summary>
        /// <param name="optimizedRouteId">Id for OptimizedRoute.</param>
        /// <returns>The number of rows affected. -1 if not possible to determine.</returns>
        public int MarkAsInProgress(int optimizedRouteId) 
        {
            return adapter.Value.MarkAsInProgress(optimizedRouteId); 

        }

        /// <summary>
        /// Finds out if an account is licensed.
        /// </summary>
        /// <param name="account">Account to find license for.</param>
        /// <returns>True if the account is licensed.</returns>
        public bool IsLicensed(IAccount account)
        {
            if (account == null)
            {
                return false;
            }
            // The licence is decided by Verify for the account name alone. A null account is
            // reported as unlicensed rather than failing.
            var verify = new Verify(account.Name);
            return verify.RouteOptimization;
        }

        /// <summary>
        /// Gets Airspaces that should be avoided on a certain flight route based on crew licenses.
        /// </summary>
        /// <param name="account">Current account.</param>
        /// <param name="depAirport">Departure Airport.</param>
        /// <param name="destAirport">Destination Airport.</param>
        /// <returns>Airspaces that needs to be avoided.</returns>
        public IEnumerable<string> GetAvoidFIRs(IAccount account, IAirport depAirport, IAirport destAirport)
        {
            // No null checks are made here, so a null account or airport throws
            // NullReferenceException before the database is reached. The adapter rejects an empty
            // account name.
            return adapter.Value.GetAvoidFIRs(account.Name, depAirport.Identifier, destAirport.Identifier);
        }
    }
}
