/*
 * Persists and reads route optimization data through SQL Server stored procedures, implementing
 * the route adapter interface that the manager singleton creates lazily. Each public method opens
 * its own SqlConnection from the stored connection string, runs one or more procedures and
 * disposes the connection before returning, so an instance holds no open state between calls.
 * SaveResult writes a route update and its KPI rows inside one transaction, while each Mark method
 * runs a single status procedure outside a transaction. The write methods treat a row count of -1
 * from ExecuteNonQuery as failure and throw, and the read methods map reader rows into entity
 * objects or strings.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Transactions;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.RouteOptimization;
using SelnoTix.Domain.RouteOptimization.Entity;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.Domain.RouteOptimization.Adapters
{
    /// <summary>The OptimizedRoute database adapter class is used to adapt to database calls without letting the database specifics enter the RouteOptimization domain. 
    /// The instance is used for the 'RouteOptimization' database adaption i.e. creation and manipulation of RouteOptimization data stored in a database.</summary>
    public class OptimizedRouteDatabaseAdapter : IOptimizedRouteAdapter
    {
        /// <summary>
        /// Static logger shared by every instance, created once when the type is first used.
        /// </summary>
        static readonly ASLog log = ASLogManager.Instance.GetLogger(typeof(OptimizedRouteDatabaseAdapter));

        /// <summary>The connection string is used when calling to the database.</summary>
        readonly string connectionString;

        /// <summary>
        /// Initializes a new instance of the <see cref="OptimizedRouteDatabaseAdapter" /> class by storing the provided connection string.
        /// The class is in charge of managing connections internally.
        /// </summary>
        /// <param name="connectionString">Must be a proper database connection string for accessing the RouteOptimization database.</param>
        public OptimizedRouteDatabaseAdapter(string connectionString)
        {
            // The string is stored without validation, so a malformed or empty value only fails
            // when a method first calls Open.
            this.connectionString = connectionString;
            log.Debug("OptimizedRouteDatabaseAdapter ctor complete.");
        }

        /// <summary>
        /// Saves the result of a flight log optimization and kpit values to the database.
        /// </summary>
        public int SaveResult(IEOptimizedRoute optimizedRoute)
        {
            if (optimizedRoute == null)
            {
                throw new ArgumentNullException(nameof(optimizedRoute));
            }

            // Accumulates affected-row counts: the route update count plus each KPI insert count.
            // Example: an update touching 1 row and two KPI inserts of 1 row each give 3.
            var returnValue = 0;
            using (var connection = new SqlConnection(connectionString))
            {
                // The connection must be open before BeginTransaction can be called on it.
                connection.Open();
                log.DebugFormat("Starting transaction 'OptRouteSaveResult' for optimizedRouteId={0}.", optimizedRoute.Id);
                // The update and every KPI insert share this transaction, so either all rows are
                // written on Commit or, on any exception, none are.
                using (var transaction = connection.BeginTransaction("OptRouteSaveResult"))
                {
                    try
                    {
                        var sqlStatement = "dbo.AS_UpdateFlightLogOptimizedRoute";
                        using (var command = new SqlCommand(sqlStatement, connection, transaction))
                        {
                            command.CommandType = CommandType.StoredProcedure;
                            command.Parameters.AddWithValue("@OptimizedRouteId", optimizedRoute.Id);
                            command.Parameters.AddWithValue("@ATCRoute", optimizedRoute.ATCRoute);
                            // Enum values are sent as their integer codes, since Convert.ToInt32
                            // on an enum yields its underlying number.
                            command.Parameters.AddWithValue("@ResultId", Convert.ToInt32(optimizedRoute.Result));
                            command.Parameters.AddWithValue("@StatusId", Convert.ToInt32(optimizedRoute.Status));
                            command.Parameters.AddWithValue("@TriggerValueId", Convert.ToInt32(optimizedRoute.TriggerType));
                            returnValue = command.ExecuteNonQuery();
                        }
                        log.DebugFormat("AS_UpdateFlightLogOptimizedRoute result={0}", returnValue);

                        // ExecuteNonQuery returns -1 when no row count is reported, which is
                        // treated here as a failed update and turned into an exception that
                        // reaches the rollback below.
                        if (returnValue == -1)
                        {
                            throw new InvalidOperationException("The sql result -1 is not valid (1).");
                        }

                        // A null KPI collection skips the inserts and saves only the route update;
                        // an empty collection has the same effect because the loop never runs.
                        if (optimizedRoute.KPIValues != null)
                        {
                            sqlStatement = "dbo.AS_InsertFlightLogOptimizedRoute_KPIValue";
                            foreach (var kpiValue in optimizedRoute.KPIValues)
                            {
                                int resultFromForEach;
                                // A new command is built for each KPI because its parameter values
                                // differ, but every command reuses the same connection and
                                // transaction.
                                using (var command = new SqlCommand(sqlStatement, connection, transaction))
                                {
                                    command.CommandType = CommandType.StoredProcedure;
                                    command.Parameters.AddWithValue("@OptimizedRouteId", optimizedRoute.Id);
                                    command.Parameters.AddWithValue("@KPITypeId", Convert.ToInt32(kpiValue.KPIType));
                                    command.Parameters.AddWithValue("@UnitId", Convert.ToInt32(kpiValue.UnitType));
                                    command.Parameters.AddWithValue("@Value", kpiValue.Value);
                                    command.Parameters.AddWithValue("@OriginalValue", kpiValue.OriginalValue);
                                   
                                    resultFromForEach = command.ExecuteNonQuery();
                                }
                                log.DebugFormat("AS_InsertFlightLogOptimizedRoute_KPIValue result={0}", resultFromForEach);

                                // Same -1 rule as the update: one failing insert ends the loop and
                                // rolls back the update and any earlier inserts.
                                if (resultFromForEach == -1)
                                {
                                    throw new InvalidOperationException("The sql result -1 is not valid (2).");
                                }
                                returnValue += resultFromForEach;
                            }
                        }

                        // Reached only after every procedure call returned a count other than -1.
                        transaction.Commit();
                        log.Debug("Transaction committed.");
                    }
                    catch (Exception ex)
                    {
                        // Rollback can itself fail, for example on a broken connection; then a new
                        // exception carries the rollback message, with the first exception as its
                        // inner exception.
                        try
                        {
                            transaction.Rollback();
                            log.CriticalError(@"The Transaction was rolled back, going to throw error now.");
                        }
                        catch (Exception ex2)
                        {
                            throw new Exception("Could not rollback the tx (see inner ex for the commit exception): " + ex2.Message, ex);
                        }
                        // Once rollback succeeded, the original exception is rethrown with its
                        // stack trace and no count is returned.
                        throw;
                    }
                }
            }
            // Returned only after Commit, so the total covers every procedure call made in the
            // transaction.
            return returnValue;
        }

        /// <summary>
        /// Mark OptimizedRoute as closed. 
        /// </summary>
        /// <param name="optimizedRouteId">Id for OptimizedRoute.</param>
        /// <returns>The number of rows affected. -1 if not possible to determine.</returns>
        public int MarkAsClosed(int optimizedRouteId)
        {
            // Ids of zero or below are rejected before any connection is opened.
            if (optimizedRouteId <= 0)
            {
                throw new ArgumentOutOfRangeException(nameof(optimizedRouteId));
            }
            var returnValue = 0;
            using (var connection = new SqlConnection(connectionString))
            {
                using (var command = new SqlCommand("dbo.AS_RouteOptimization_MarkRouteOptimizationAsClosed", connection))
                {
                    command.CommandType = CommandType.StoredProcedure;
                    connection.Open();

                    command.Parameters.AddWithValue("@OptimizedRouteId", optimizedRouteId); 
                    returnValue = command.ExecuteNonQuery();
                }
                // Logged before the -1 check, so a failing result still appears in the debug log.
                log.DebugFormat("AS_RouteOptimization_MarkRouteOptimizationAsClosed for optimizedRouteId={0} result={1}", optimizedRouteId, returnValue);

                // Only -1 throws; a count of 0 is returned to the caller as a normal result.
                if (returnValue == -1)
                {
                    throw new InvalidOperationException("The sql result -1 is not valid (3).");
                }
            }
            return returnValue; 

        }

        /// <summary>
        /// Mark OptimizedRoute as error.
        /// </summary>
        /// <param name="optimizedRouteId">Id for OptimizedRoute.</param>
        /// <returns>The number of rows affected. -1 if not possible to determine.</returns>
        public int MarkAsError(int optimizedRouteId)
        {
            if (optimizedRouteId <= 0)
            {
                throw new ArgumentOutOfRangeException(nameof(optimizedRouteId));
            }
            var returnValue = 0;
            using (var connection = new SqlConnection(connectionString))
            {
                // Same id validation, logging and -1 handling as MarkAsClosed; only the stored
                // procedure differs.
                using (var command = new SqlCommand("dbo.AS_RouteOptimization_MarkRouteOptimizationAsError", connection))
                {
                    command.CommandType = CommandType.StoredProcedure;
                    connection.Open();

                    command.Parameters.AddWithValue("@OptimizedRouteId", optimizedRouteId);
                    returnValue = command.ExecuteNonQuery();
                }
                log.DebugFormat("AS_RouteOptimization_MarkRouteOptimizationAsError for optimizedRouteId={0} result={1}", optimizedRouteId, returnValue);

                if (returnValue == -1)
                {
                    throw new InvalidOperationException("The sql result -1 is not valid (3).");
                }
            }
            return returnValue; 

        }

        /// <summary>
        /// Mark OptimizedRoute as in progress.
        /// </summary>
        /// <param name="optimizedRouteId">Id for OptimizedRoute.</param>
        /// <returns>The number of rows affected. -1 if not possible to determine.</returns>
        public int MarkAsInProgress(int optimizedRouteId)
        {
            if (optimizedRouteId <= 0)
            {
                throw new ArgumentOutOfRangeException(nameof(optimizedRouteId));
            }
            var returnValue = 0;
            using (var connection = new SqlConnection(connectionString))
            {
                // Same id validation, logging and -1 handling as MarkAsClosed; only the stored
                // procedure differs.
                using (var command = new SqlCommand("dbo.AS_RouteOptimization_MarkRouteOptimizationAsInProgress", connection))
                {
                    command.CommandType = CommandType.StoredProcedure;
                    connection.Open();

                    command.Parameters.AddWithValue("@OptimizedRouteId", optimizedRouteId);
                    returnValue = command.ExecuteNonQuery();
                }
                log.DebugFormat("AS_RouteOptimization_MarkRouteOptimizationAsInProgress for optimizedRouteId={0} result={1}", optimizedRouteId, returnValue);

                if (returnValue == -1)
                {
                    throw new InvalidOperationException("The sql result -1 is not valid (4).");
                }
            }
            return returnValue; 
        }

        /// <summary>
        /// Not used at the moment.
        /// </summary>
        /// <exception cref="NotSupportedException"></exception>
        public int MarkAsOpen(int optimizedRouteId)
        {
            // Always throws NotSupportedException, whatever the id.
            throw new NotSupportedException();
        }

        /// <summary>
        /// Not used at the moment.
        /// </summary>
        /// <exception cref="NotSupportedException"></exception>
        public void Delete(int calculatedRouteId)
        {
            // Always throws NotSupportedException, whatever the id.
            throw new NotSupportedException();
        }

        /// <summary>
        /// Reads every row of the route challenge list procedure into a new list; an empty result
        /// gives an empty list, never null.
        /// </summary>
        public IEnumerable<IERouteChallenge> GetRouteChallenges()
        {
            var returnValue = new List<IERouteChallenge>();

            // Suppress keeps this connection out of any ambient transaction the caller has open,
            // so the read is not enlisted in it.
            using (var scope = new TransactionScope(TransactionScopeOption.Suppress))
            {
                using (var connection = new SqlConnection(connectionString))
                {
                    using (var command = new SqlCommand(@"dbo.AS_RouteOptimization_GetRouteChallengeList", connection))
                    {
                        command.CommandType = CommandType.StoredProcedure;
                        connection.Open();

                        using (var reader = command.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                // The Id column becomes OptimizedRouteId. Trigger type and unit
                                // integers are cast to their enums without range checks, so an
                                // unknown code yields an undefined enum value. TriggerValue is
                                // read as decimal and converted to double. A NULL in any of these
                                // columns makes its typed Get call throw.
                                returnValue.Add(new ERouteChallenge
                                {
                                    OptimizedRouteId = reader.GetInt32(reader.GetOrdinal("Id")),
                                    FlightLogId = reader.GetInt32(reader.GetOrdinal("FlightLogId")),
                                    FLT = reader.GetString(reader.GetOrdinal("FLT")),
                                    OptimalTrigger = new EOptimalTrigger
                                    {
                                       Type = (TriggerType)reader.GetInt32(reader.GetOrdinal("TriggerValueId")),
                                       Unit = (UnitType)reader.GetInt32(reader.GetOrdinal("TriggerUnitId")),
                                       Value = Convert.ToDouble(reader.GetDecimal(reader.GetOrdinal("TriggerValue")))
                                    }
                                });
                            }
                        }
                    }
                }
            }
            return returnValue; 
        }

        /// <summary>
        /// Returns the FIR names the procedure lists for the given PPS name and airport pair, in
        /// the order the reader delivers them.
        /// </summary>
        public IEnumerable<string> GetAvoidFIRs(string PPSName, string departureICAO, string destinationICAO)
        {
            // Only PPSName is checked, and null or empty throws ArgumentOutOfRangeException rather
            // than ArgumentNullException; the two ICAO codes are passed on unchecked.
            if (string.IsNullOrEmpty(PPSName))
            {
                throw new ArgumentOutOfRangeException(nameof(PPSName));
            }

            var returnValue = new List<string>();
            using (var connection = new SqlConnection(connectionString))
            {
                using (var command = new SqlCommand("dbo.AS_RouteOptimization_GetAvoidFIR", connection))
                {
                    command.CommandType = CommandType.StoredProcedure;
                    connection.Open();

                    command.Parameters.AddWithValue("@PPSName", PPSName);
                    command.Parameters.AddWithValue("@DepICAO", departureICAO);
                    command.Parameters.AddWithValue("@DestICAO", destinationICAO);
                    using (var reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // Each row contributes one string, so duplicate rows give duplicate
                            // entries in the list.
                            var AvoidFIR = reader.GetString(reader.GetOrdinal("AvoidFIR"));  
                            returnValue.Add(AvoidFIR);
                        }
                    }
                }
                log.DebugFormat("AS_RouteOptimization_FindAvoidFIRList for PPSName={0} Found={1} FIRs", PPSName, returnValue.Count);
                // Returning inside the using block still disposes the connection, after the list
                // is complete.
                return returnValue;
            }
        }
    }
}
