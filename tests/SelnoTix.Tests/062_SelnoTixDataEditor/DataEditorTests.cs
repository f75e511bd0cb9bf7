/*
 * Exercises the account's CSV table editor end to end. The reader lists and reads tables using
 * their schemas, and the saver writes them back. It also checks how repeated schema column names
 * are made unique and how rule keys become cell validation rules, with FIR rules checked against a
 * NAV2 database. The first test must set the application instance and initialize Config before
 * building the reader, and it resets the user configuration in a finally block whatever the
 * outcome.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using Microsoft.SqlServer.Types;
using SelnoTix.Business.Configuration;
using SelnoTix.Business.Configuration.Model;
using SelnoTix.DataEditor.DataReader;
using SelnoTix.DataEditor.DataReader.Converters;
using SelnoTix.DataEditor.DataSaver;
using SelnoTix.DataEditor.ViewModel.Validation;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Legacy;
using SelnoTix.NavigationDatabase.Route;
using SelnoTix.Tests.ASWebServices;
using SelnoTix.Tests.DomainASLocation;
using SelnoTix.Tests.SqlServerStandIn;
using Xunit;

namespace SelnoTix.Tests.DataEditor
{
    /// <summary>
    /// The reader takes the account's configuration (059's Config, shared by the whole process) and
    /// the installation's registry, so these run alone.
    /// </summary>
    [Collection(Installation.Collection)]
    public class DataEditorTests
    {
        // The listed table is found in the company data, read under its schema with line
        // numbers from 10, and saved back without them.
        [Fact]
        public void TableIsListedReadAndSaved()
        {
            // Disposing the installation removes its registry keys and temporary shared folder,
            // including every file written below.
            using (var installation = new Installation())
            {
                EApplicationAccessor.SetApplicationInstance(ASConfiguration.EApplication.Instance);
                string configuration = MFileLocationsManager.Instance().ProgramDataConfigurationDir();
                Directory.CreateDirectory(configuration);
                // Two tables are listed, but only Ops\fuel.csv is created. The reader returning a
                // single name therefore shows that listed tables missing from the account folder
                // are left out.
                File.WriteAllText(Path.Combine(configuration, "PPS8CSV.CSV"), "Ops\\fuel.csv\r\nnotes.csv\r\n");
                // Schema lines in order: column names, one rule key per column, column
                // descriptions, a blank line, then the table description asserted below.
                File.WriteAllText(Path.Combine(configuration, "fuel.csc"), "ADEP;FUEL\r\nisvalidairport;isnumeric\r\nDeparture;Fuel in kg\r\n\r\nStandard fuel\r\n");
                Directory.CreateDirectory(Path.Combine(installation.AccountPath, "Ops"));
                string table = Path.Combine(installation.AccountPath, "Ops", "fuel.csv");
                // The blank line between the rows gets no row of its own, so EDDM is numbered 11
                // rather than 12.
                File.WriteAllText(table, "ADEP;FUEL\r\nEDDF;1200\r\n\r\nEDDM;900\r\n");
                // Even with this alias set, the FUEL column still reads back as Fuel.
                File.WriteAllText(Path.Combine(Directory.CreateDirectory(Path.Combine(installation.AccountPath, "Configuration")).FullName, "CorporateSettings.xml"),
                    "<CorporateSettings><SettingsDivision Name=\"Features\"><Setting Key=\"CompanyFuelAlias\" Value=\"Reserve\"/></SettingsDivision></CorporateSettings>");
                WebServiceFactoryFacade.RegisterTokenService(StandIn.Url("TokenService"));
                // Config must be initialized before the reader is built, because the reader takes
                // the account's configuration from it.
                Config.Initialize(new ConfigurationPrerequisites(new DirectoryInfo(installation.SharedPath), StandIn.Url("WebConfigurations"),
                    Directory.CreateDirectory(Path.Combine(installation.SharedPath, "cache"))));
                try
                {
                    var reader = new CsvFileReader(installation.User, new FeaturesSettings());

                    var fileName = Assert.Single(reader.GetAllCsvFileNames());
                    Assert.Equal("fuel.csv", fileName.FileName);
                    IPPS8DataSet dataSet = reader.ReadCsvData(fileName);

                    Assert.True(dataSet.FirstColumnIsLineNumber);
                    // The upper-case headers ADEP and FUEL come back recased as Adep and Fuel.
                    // Skip(1) leaves out the line-number column.
                    Assert.Equal(new[] { "Adep", "Fuel" }, dataSet.ColumnNames.Skip(1));
                    Assert.Equal("Standard fuel", dataSet.Description);
                    // Numbering starts at 10. Cell values stay strings, e.g. "1200" rather than
                    // 1200.
                    Assert.Equal(new object[] { 10, "EDDF", "1200" }, dataSet.DataTable.Rows[0].ItemArray);
                    Assert.Equal(new object[] { 11, "EDDM", "900" }, dataSet.DataTable.Rows[1].ItemArray);

                    // The new row goes before the given row (EDDM), so the saved order becomes
                    // EDDF, EDDH, EDDM.
                    DataRow added = dataSet.InsertRow(dataSet.DataTable.Rows[1]);
                    added[1] = "EDDH";
                    added[2] = "700";
                    // The saver writes the recased header and drops both the line-number column
                    // and the original blank line.
                    new CsvFileSaver().SaveData(dataSet, fileName);
                    Assert.Equal(new[] { "Adep;Fuel", "EDDF;1200", "EDDH;700", "EDDM;900" }, File.ReadAllLines(table));

                    string plain = Path.Combine(installation.AccountPath, "Ops", "plain.csv");
                    File.WriteAllText(plain, "A\r\n1\r\n");
                    // plain.csv has no schema and is not in the list, so reading it yields no
                    // column names.
                    Assert.Empty(reader.ReadCsvData(new SelnoTix.Utility.ASIoUtility.ASFileName(plain)).ColumnNames);
                }
                finally
                {
                    // Puts the process-wide configuration back to a user of account EDDF. This
                    // runs even when an assertion above fails.
                    Config.ResetUserConfiguration(new User(installation.User.UserNameString, installation.User.Password, new Account("EDDF")));
                }
            }
        }

        // A schema naming a column, then that name with a number, then the name again, still loads.
        [Fact]
        public void RepeatedColumnNamesGetFreeSuffixes()
        {
            // With no converters, the schema's names are kept exactly as given.
            var dataSet = new PPS8DataSet("x.csv", new IColumnNameConverter[0], new IColumnDescriptionConverter[0]);
            dataSet.CreateDataSetColumns(new CSCFileContent { ColumnNames = new List<string> { "A", "A1", "A" } });
            // Worked case: A stays A and A1 stays A1. The second A cannot take A1, which is used,
            // so it becomes A2.
            Assert.Equal(new[] { "A", "A1", "A2" }, dataSet.ColumnNames.Skip(1));
        }

        // The schema's rule keys give the rules; values are checked, FIRs against the NAV2 data set.
        [Fact]
        public void CellsAreValidatedByTheSchemasRules()
        {
            var factory = new ValidationRulesFactory(null, new NavigationManager(SqlServer.ConnectionString(Nav2WithLangen())));

            // Keys are comma-separated and an unknown key yields no rule, so three keys give two
            // rules in the order given: isnumeric, then isweekdaylist.
            var rules = factory.GetValidationRules("isnumeric,isweekdaylist,nosuchrule");
            Assert.Equal(2, rules.Count);
            Assert.True(rules[1].Validate("1357").IsSuccess);
            // 1337 differs from 1357 only by repeating the 3, and that is refused.
            Assert.False(rules[1].Validate("1337").IsSuccess);
            Assert.False(rules[0].Validate("12a").IsSuccess);
            Assert.False(string.IsNullOrEmpty(rules[0].Validate("12a").ErrorMessage));

            var firs = factory.GetValidationRule("IsValidFIRListWithWildCards");
            // EDGG is the only FIR in this database. ED*G and #GG both pass, while ED*M matches
            // nothing.
            Assert.True(firs.Validate("ED*G,#GG").IsSuccess);
            Assert.False(firs.Validate("ED*M").IsSuccess);
            // One unknown FIR (EDMM) fails the whole list, even though EDGG is valid.
            Assert.False(firs.Validate("EDGG,EDMM").IsSuccess);
            Assert.True(factory.GetValidationRule("isvalidtime").Validate("0930").IsSuccess);
            // 0960 fails because its last two digits are 60.
            Assert.False(factory.GetValidationRule("isvalidtime").Validate("0960").IsSuccess);
        }

        /// <summary>
        /// Creates a NAV2 database holding only system parameters and the Langen FIR (EDGG), which
        /// the FIR rule is checked against.
        /// </summary>
        private static string Nav2WithLangen()
        {
            string db = SqlServer.NewDatabase("NAV2", "009_SelnoTixNavigationDatabase/database/NAV2.sql");
            SqlServer.Execute(db, "INSERT INTO SystemParameters (Id, positionfactor, ValidFrom, ValidTo, ProductionToolVersion) VALUES (1, @Factor, @From, @To, @Version)",
                "@Factor", (short)100, "@From", new DateTime(2026, 11, 26), "@To", new DateTime(2026, 12, 24), "@Version", "7.1");
            // Geography columns need a UDT parameter, so the WKT text is parsed into a
            // SqlGeography value.
            SqlParameter Shape(string wkt) => new SqlParameter { SqlDbType = SqlDbType.Udt, UdtTypeName = "geography", Value = SqlGeography.Parse(wkt) };
            // The same shape fills all three geography columns.
            SqlServer.Execute(db, "INSERT INTO Airspace (Id, ICAOCode, Name, FIRUpperLimitFl, UIRLowerLimitFl, UIRUpperLimitFl, AirspaceAddress, AirspaceType, SQLGeography, SmallerSQLGeography, BufferedSQLGeography) " +
                "VALUES (1, 'EDGG', 'LANGEN', 245, 245, 660, 'EDGGZQZX', 0, @Shape, @Shape, @Shape)", "@Shape", Shape("POLYGON((7 49, 10 49, 10 51, 7 51, 7 49))"));
            // Returns the database name; the caller turns it into a connection string.
            return db;
        }
    }
}
