/*
 * Tests of the route-optimization manager, run against one database built once from the schema
 * script. A Program is started in an application domain of its own, and its configuration file
 * carries that database's connection string, so the manager's singleton inside that domain
 * connects to it. Each fact first writes rows straight into the database through
 * SqlServer.Execute. It then calls the manager through the Program proxy and reads columns back
 * with Query. Because every fact shares the database, each one uses its own range of route ids
 * (1xx, 2xx, 3xx). Only the rollback fact builds a second database, since it drops a table.
 */
using System;
using System.IO;
using System.Linq;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.RouteOptimization;
using SelnoTix.Domain.Users;
using SelnoTix.Domain.RouteOptimization.Common;
using SelnoTix.Domain.RouteOptimization.Entity;
using SelnoTix.Domain.RouteOptimization.Mediator;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Tests.SqlServerStandIn;
using Xunit;

namespace SelnoTix.Tests.RouteOptimization
{
    /// <summary>
    /// The route-optimization manager as a program runs it: in a domain whose .config names the RouteOptimization
    /// connection (a database of the SQL Server stand-in with 048's schema).
    /// </summary>
    public class RouteOptimizationTests
    {
        /// <summary>
        /// Static and shared by every fact in the class, so rows left behind by one fact are
        /// visible to the others.
        /// </summary>
        static readonly string Database = SqlServer.NewDatabase("RouteOptimization", "048_SelnoTixDomainRouteOptimization/src/Database/RouteOptimization.sql");
        /// <summary>
        /// Static initializers run in textual order, so Database already exists when its connection
        /// string is passed here.
        /// </summary>
        static readonly Program Run = Program.Start(SqlServer.ConnectionString(Database));

        /// <summary>
        /// Seeds an open or closed route whose other columns are derived from the id. For example,
        /// Route(101, 1) gives FlightLogId 1010 and FLT "FLT101", with trigger ids 2/2 and value
        /// 12.5.
        /// </summary>
        static void Route(int id, int status)
        {
            SqlServer.Execute(Database, "INSERT INTO FlightLogOptimizedRoute (Id, FlightLogId, FLT, StatusId, TriggerValueId, TriggerUnitId, TriggerValue) VALUES (@Id, @Log, @FLT, @Status, 2, 2, 12.5)",
                "@Id", id, "@Log", id * 10, "@FLT", "FLT" + id, "@Status", status);
        }

        static string Stored(string sql, int id) => Run.Query(sql, id);

        [Fact]
        public void RouteChallengesAreTheOpenRoutesWithTheirTrigger()
        {
            // Status 1 is expected among the challenges and status 2 is not, so only the first row
            // should come back.
            Route(101, 1);
            Route(102, 2);
            // Shows how the seeded trigger ids 2/2 read back: as Time and Minutes, with value
            // 12.5.
            Assert.Contains("101 1010 FLT101 Time Minutes 12.5", Run.Challenges());
            Assert.DoesNotContain(Run.Challenges(), c => c.StartsWith("102 "));
        }

        [Fact]
        public void SaveResultStoresRouteAndKPIValuesTogether()
        {
            Route(201, 3);
            // The route carries two KPI values, and Save is expected to return 3.
            Assert.Equal(3, Run.Save(201, false));
            // Result Improved is stored as 3 and status Closed as 2 (the same 2 that
            // Mark("Closed") writes further down). TriggerType Time stays 2.
            Assert.Equal("EKCH DCT ESSA|3|2|2", Stored("SELECT ATCRoute || '|' || ResultId || '|' || StatusId || '|' || TriggerValueId FROM FlightLogOptimizedRoute WHERE Id = @Id", 201));
            // Ordered by KPI type: Distance is stored as type 1 and Fuel as type 5. Each row gets
            // the route's id, even though CreateValue was called without one.
            Assert.Equal("1:4:95.5:100.0;5:5:900.0:1000.0", Stored("SELECT group_concat(KPITypeId || ':' || UnitId || ':' || Value || ':' || OriginalValue, ';') FROM (SELECT * FROM FlightLogOptimizedRoute_KPIValue WHERE OptimizedRouteId = @Id ORDER BY KPITypeId)", 201));
        }

        // The KPI table is dropped from a database of its own, so the KPI insert fails after the route update.
        [Fact]
        public void AFailedKPIInsertRollsTheRouteBack()
        {
            // A fresh database, because dropping the KPI table from the shared one would break
            // every later Save.
            string database = SqlServer.NewDatabase("RouteOptimization", "048_SelnoTixDomainRouteOptimization/src/Database/RouteOptimization.sql");
            var run = Program.Start(SqlServer.ConnectionString(database));
            SqlServer.Execute(database, "INSERT INTO FlightLogOptimizedRoute (Id, FlightLogId, FLT, StatusId, TriggerValueId, TriggerUnitId, TriggerValue) VALUES (202, 2020, 'FLT202', 3, 2, 2, 12.5)");
            // Passing true drops FlightLogOptimizedRoute_KPIValue before SaveResult runs.
            Assert.Throws<System.Data.SqlClient.SqlException>(() => run.Save(202, true));
            // IFNULL makes a null ATCRoute empty. "3" therefore means the route text was never
            // written and the status is still the seeded 3.
            Assert.Equal("3", run.Query("SELECT IFNULL(ATCRoute, '') || StatusId FROM FlightLogOptimizedRoute WHERE Id = @Id", 202));
        }

        [Fact]
        public void MarkChangesTheStatusOfOneRoute()
        {
            Route(301, 1);
            // Each Mark call returns the number of rows changed: 1 for the existing route and 0
            // for the unknown 399. Id 0 is refused with an exception instead.
            Assert.Equal(1, Run.Mark("InProgress", 301));
            Assert.Equal("3", Stored("SELECT StatusId FROM FlightLogOptimizedRoute WHERE Id = @Id", 301));
            // Error and then Closed are applied in turn; only the last status, 2, remains.
            Assert.Equal(1, Run.Mark("Error", 301));
            Assert.Equal(1, Run.Mark("Closed", 301));
            Assert.Equal("2", Stored("SELECT StatusId FROM FlightLogOptimizedRoute WHERE Id = @Id", 301));
            Assert.Equal(0, Run.Mark("Closed", 399));
            Assert.Throws<ArgumentOutOfRangeException>(() => Run.Mark("Closed", 0));
        }

        [Fact]
        public void AvoidFIRsAreThoseOfTheAccountsCityPair()
        {
            // Of the four seeded rows, only two match Nordic Air from EKCH to RJTT. The EFHK row
            // differs by departure and the Other Air row by account.
            foreach (var (name, dep, fir) in new[] { ("Nordic Air", "EKCH", "UUWV"), ("Nordic Air", "EKCH", "UMMV"), ("Nordic Air", "EFHK", "ULLL"), ("Other Air", "EKCH", "LLLL") })
                SqlServer.Execute(Database, "INSERT INTO RouteOptimizationAvoidFIR (PPSName, DepICAO, DestICAO, AvoidFIR) VALUES (@Name, @Dep, 'RJTT', @Fir)", "@Name", name, "@Dep", dep, "@Fir", fir);
            // The expected order is alphabetical, UMMV before UUWV, not the order in which the
            // rows were inserted.
            Assert.Equal(new[] { "UMMV", "UUWV" }, Run.AvoidFIRs("Nordic Air", "EKCH", "RJTT"));
            Assert.Throws<ArgumentOutOfRangeException>(() => Run.AvoidFIRs("", "EKCH", "RJTT"));
        }

        // The licence check up to the refusal: with no licence granted (offline here, refused online) the account is not licensed.
        [Fact]
        public void AccountWithoutLicenceIsNotLicensed()
        {
            // Runs in the test's own domain, not in Program's, so the manager here reads the
            // host's configuration.
            Assert.False(MRouteOptimizationManager.Instance.IsLicensed(new EAccount { Name = "Nordic Air" }));
            Assert.False(MRouteOptimizationManager.Instance.IsLicensed(null));
        }

        [Fact]
        public void KPIValueTakesTheDefinitionsType()
        {
            var value = new EKPIDefinition { KPIType = KPIType.Fuel }.CreateValue(900, 1000, UnitType.KiloGram, 7);
            Assert.Equal((KPIType.Fuel, 900.0, 1000.0, UnitType.KiloGram, 7), (value.KPIType, value.Value, value.OriginalValue, value.UnitType, ((EKPIValue)value).OptimizedRouteId));
            // Calling CreateValue on a null reference yields ArgumentNullException rather than
            // NullReferenceException, which only an extension method on IEKPIDefinition allows.
            Assert.Throws<ArgumentNullException>(() => ((IEKPIDefinition)null).CreateValue(1, 1, UnitType.Percent));
        }

        /// <summary>Runs the manager in a domain of its own, whose configuration file names the connection.</summary>
        public class Program : MarshalByRefObject
        {
            /// <summary>
            /// Set through the proxy right after creation. Save and Query each open their own
            /// SqlConnection with it.
            /// </summary>
            string m_Connection;

            public static Program Start(string connection)
            {
                // A unique name per call, so two programs, the shared one and the rollback fact's,
                // never share a configuration file.
                string config = Path.Combine(Path.GetTempPath(), "routeoptimization-" + Guid.NewGuid().ToString("N") + ".config");
                File.WriteAllText(config, "<configuration><connectionStrings><add name=\"RouteOptimization\" connectionString=\"" + connection + "\" /></connectionStrings></configuration>");
                // ApplicationBase lets the new domain load the test assemblies. ConfigurationFile
                // is what makes the connection named RouteOptimization resolve to this database
                // there.
                var domain = AppDomain.CreateDomain("RouteOptimization", null, new AppDomainSetup { ApplicationBase = Path.GetDirectoryName(typeof(Program).Assembly.Location), ConfigurationFile = config });
                // CreateInstanceAndUnwrap returns a proxy, because Program is a
                // MarshalByRefObject. Every later call on it runs in the new domain.
                var program = (Program)domain.CreateInstanceAndUnwrap(typeof(Program).Assembly.FullName, typeof(Program).FullName);
                program.m_Connection = connection;
                // The domain is left to the process's end: unloading it can crash Mono's runtime later.
                return program;
            }

            /// <summary>
            /// Each challenge is flattened into one space-joined line, so a fact can compare it as
            /// a single string.
            /// </summary>
            public string[] Challenges() => MRouteOptimizationManager.Instance.GetRouteChallenges()
                .Select(c => c.OptimizedRouteId + " " + c.FlightLogId + " " + c.FLT + " " + c.OptimalTrigger.Type + " " + c.OptimalTrigger.Unit + " " + c.OptimalTrigger.Value).ToArray();

            public int Save(int id, bool withoutKPITable)
            {
                // The drop has to come before SaveResult for the KPI insert to fail after the
                // route update.
                if (withoutKPITable)
                    using (var connection = new System.Data.SqlClient.SqlConnection(m_Connection))
                    using (var command = new System.Data.SqlClient.SqlCommand("DROP TABLE FlightLogOptimizedRoute_KPIValue", connection))
                    {
                        connection.Open();
                        command.ExecuteNonQuery();
                    }
                var fuel = new EKPIDefinition { KPIType = KPIType.Fuel };
                // The route sets ATCRoute, result, status and trigger. Its KPI values are Distance
                // (95.5 of 100 NM) and Fuel (900 of 1000 lb).
                return MRouteOptimizationManager.Instance.SaveResult(new EOptimizedRoute
                {
                    Id = id, ATCRoute = "EKCH DCT ESSA", Result = OptimizationResultStatus.Improved, Status = OptimizedRouteStatus.Closed, TriggerType = TriggerType.Time,
                    KPIValues = new[] { new EKPIDefinition { KPIType = KPIType.Distance }.CreateValue(95.5, 100, UnitType.NauticalMiles), fuel.CreateValue(900, 1000, UnitType.Pound) }
                });
            }

            /// <summary>
            /// Any status text other than "Closed" or "Error" falls through to MarkAsInProgress.
            /// </summary>
            public int Mark(string status, int id) =>
                status == "Closed" ? MRouteOptimizationManager.Instance.MarkAsClosed(id) : status == "Error" ? MRouteOptimizationManager.Instance.MarkAsError(id) : MRouteOptimizationManager.Instance.MarkAsInProgress(id);

            public string[] AvoidFIRs(string account, string dep, string dest) =>
                MRouteOptimizationManager.Instance.GetAvoidFIRs(new EAccount { Name = account }, Airport(dep), Airport(dest)).ToArray();

            /// <summary>
            /// The point carries the ICAO code in three of its text fields. Its coordinates are
            /// zero and its other texts empty.
            /// </summary>
            static EAirport Airport(string icao) => new EAirport(new EPoint(0, 0, 0, "", "", icao, icao, "", "", icao), true, "", AirportTypeEnum.AIRPORT, "", false, "");

            public string Query(string sql, int id)
            {
                using (var connection = new System.Data.SqlClient.SqlConnection(m_Connection))
                using (var command = new System.Data.SqlClient.SqlCommand(sql, connection))
                {
                    // Every query binds @Id, so any SQL passed in must use that parameter name.
                    command.Parameters.AddWithValue("@Id", id);
                    connection.Open();
                    return Convert.ToString(command.ExecuteScalar(), System.Globalization.CultureInfo.InvariantCulture);
                }
            }
        }
    }
}
