using System;
using System.IO;
using System.Linq;
using SelnoTix.Domain.Aircraft;
using SelnoTix.Domain.Aircraft.Entity;
using SelnoTix.Tests.SqlServerStandIn;
using Xunit;

namespace SelnoTix.Tests.DomainAircraft
{
    /// <summary>
    /// The database adapter as a program runs it: in a domain whose .config names the AircraftData
    /// connection (a database of the SQL Server stand-in with 024's schema), on rows the test inserts.
    /// </summary>
    public class AircraftDatabaseTests
    {
        static readonly string Database = SqlServer.NewDatabase("AircraftData", "024_SelnoTixDomainAircraft/src/Database/Aircraft.sql");
        static readonly Program Run = Program.Start("<connectionStrings><add name=\"AircraftData\" connectionString=\"" + SqlServer.ConnectionString(Database) + "\" /></connectionStrings>");

        static void Row(int id, bool legacy, string entityData, string name, string directory, string entity)
        {
            SqlServer.Execute(Database, "INSERT INTO Aircraft (ID, containsLegacyData, EntityData, AircraftName, directory, entity) VALUES (@Id, @Legacy, @EntityData, @Name, @Directory, @Entity)",
                "@Id", id, "@Legacy", legacy, "@EntityData", entityData, "@Name", name, "@Directory", directory, "@Entity", entity);
        }

        // A legacy row gives an AC6 aircraft from EntityData; its file name and folder come from the row's columns.
        [Fact]
        public void LegacyRowGivesTheAC6AircraftWithTheRowsFileAndFolder()
        {
            Row(1, true, "<EAC6Aircraft><Name>B737</Name><TailNumber>OY-KAA</TailNumber><AC6Data>1, 2, 250</AC6Data><FileName>old.ac6</FileName><Directory>/old</Directory></EAC6Aircraft>",
                "B737.ac6", "/data/Assets", null);
            Assert.Equal("EAC6Aircraft B737 OY-KAA 1,2,250 B737.ac6 /data/Assets", Run.Aircraft(1));
        }

        // Any other row gives an aircraft entity from the entity column.
        [Fact]
        public void OtherRowGivesTheAircraftEntity()
        {
            Row(2, false, null, null, null, "<EAircraft><Name>A320</Name><TailNumber>OY-KAB</TailNumber><OperationalCost>12.5</OperationalCost></EAircraft>");
            Assert.Equal("EAircraft A320 OY-KAB 12.5", Run.Aircraft(2));
        }

        // An ID without a row gives no aircraft.
        [Fact]
        public void MissingRowGivesNoAircraft()
        {
            Assert.Null(Run.Aircraft(99));
        }

        /// <summary>Runs the adapter in a domain of its own, whose configuration file holds the given settings.</summary>
        public class Program : MarshalByRefObject
        {
            public static Program Start(string settings)
            {
                string config = Path.Combine(Path.GetTempPath(), "aircraftdata-" + Guid.NewGuid().ToString("N") + ".config");
                File.WriteAllText(config, "<configuration>" + settings + "</configuration>");
                var domain = AppDomain.CreateDomain("AircraftData", null, new AppDomainSetup { ApplicationBase = Path.GetDirectoryName(typeof(Program).Assembly.Location), ConfigurationFile = config });
                // The domain is left to the process's end: unloading it can crash Mono's runtime later.
                return (Program)domain.CreateInstanceAndUnwrap(typeof(Program).Assembly.FullName, typeof(Program).FullName);
            }

            /// <summary>The aircraft of the row as text: type, name, tail, then the kind's own fields; null without one.</summary>
            public string Aircraft(int id)
            {
                var aircraft = new MAircraftDatabaseAdapter().GetAircraftByID(id);
                if (aircraft == null)
                    return null;
                if (aircraft is EAC6Aircraft ac6)
                    return string.Join(" ", "EAC6Aircraft", ac6.Name, ac6.TailNumber, string.Join(",", ac6.AC6Data.Select(b => b.ToString())), ac6.FileName, ac6.Directory);
                var entity = (EAircraft)aircraft;
                return string.Join(" ", entity.GetType().Name, entity.Name, entity.TailNumber, entity.OperationalCost.ToString(System.Globalization.CultureInfo.InvariantCulture));
            }
        }
    }
}
