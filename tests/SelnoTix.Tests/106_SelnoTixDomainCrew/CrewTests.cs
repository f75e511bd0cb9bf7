/*
 * Tests the crew domain: the crew manager and its repository, the crew CSV adapter, the integrity
 * check against a column definition, the crew entities, the list extension methods and the
 * exception texts. Each test gets a new Installation and a crew.csv in the account's Assets folder
 * with a header and two members. Dispose then disposes the installation. Adapters that watch the
 * file are cleaned at the end of the test that uses them. Tests that need a file with different
 * content overwrite crew.csv inside the test.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using ASConfiguration;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using SelnoTix.Domain.Crew.Entity;
using SelnoTix.Domain.ASLocation;
using SelnoTix.Domain.Crew;
using SelnoTix.Domain.Crew.CrewExtensionMethods;
using SelnoTix.Domain.Crew.Exceptions;
using SelnoTix.Foundation.PelroVo.Exceptions;
using SelnoTix.Tests.DomainASLocation;
using SelnoTix.Utility.ASUnits.ASMass;
using Xunit;

namespace SelnoTix.Tests.DomainCrew
{
    /// <summary>
    /// Putting the class in the installation collection stops xUnit from running it in parallel
    /// with other tests of that collection.
    /// </summary>
    [Collection(Installation.Collection)]
    public class CrewTests : IDisposable
    {
        private const string Header = "Crew ID;Name;ID Number;GSM Number;Role";
        private readonly Installation installation = new Installation();
        private readonly string crewFile;

        public CrewTests()
        {
            string assets = Path.Combine(installation.AccountPath, "Assets");
            Directory.CreateDirectory(assets);
            crewFile = Path.Combine(assets, "crew.csv");
            File.WriteAllLines(crewFile, new[] { Header, "AB1;Anna Berg;ID-7;+45 1111;CMD", "JL2;Jonas Lind;ID-8;+45 2222;FO" });
        }

        public void Dispose()
        {
            installation.Dispose();
        }

        // The user's manager repository creates the crew manager; its repository for the
        // account's default crew location reads the account's crew.csv; members are found by ID.
        [Fact]
        public void CrewManagerReadsTheAccountsCrewFile()
        {
            // The default user's manager must be the concrete MCrewManager, not just any
            // ICrewManager.
            ICrewManager manager = EApplication.DefaultUserInstance.CrewManager;
            Assert.IsType<MCrewManager>(manager);

            IMCrewRepository repository = manager.GetRepository(MDefaultCrewLocation.CreateDefaultCrewLocation(installation.Account));
            Assert.Equal(new[] { "AB1", "JL2" }, repository.GetAllCrewMembers().Select(m => m.CrewMemberID));
            ICrewMember jonas = repository.GetCrewMember("JL2");
            Assert.Equal("Jonas Lind", jonas.FullName);
            Assert.Equal("ID-8", jonas.IDNumber);
            Assert.Equal("+45 2222", jonas.GSMNumber);
            Assert.Equal("FO", jonas.Role);
            // An unknown ID gives null, not an exception.
            Assert.Null(repository.GetCrewMember("XX9"));
        }

        // Saving appends a row; a missing file and a malformed file are refused.
        [Fact]
        public void AdapterAppendsAndRefusesMissingOrMalformedFiles()
        {
            var adapter = new MCrewCSVAdapter(crewFile);
            adapter.SaveCrewMember(new ECrewMember() { CrewMemberID = "MH3", FullName = "Maria Holm", IDNumber = "ID-9", GSMNumber = "+45 3333", Role = "CA" });
            adapter.Clean();
            // The appended row ends with a separator, one more than the header has.
            Assert.Equal("MH3;Maria Holm;ID-9;+45 3333;CA;", File.ReadAllLines(crewFile).Last());
            // The lower-case ID "mh3" finds MH3, so IDs match regardless of case, and the adapter
            // still answers after Clean.
            Assert.Equal("Maria Holm", adapter.GetData("mh3").FullName);

            Assert.Throws<ASCrewDataNotFoundException>(() => new MCrewCSVAdapter(crewFile + ".none"));
            Assert.Throws<ASCrewCSVAdapterException>(() => new MCrewCSVAdapter(""));
            File.WriteAllLines(crewFile, new[] { Header, "XY4;Short Row" });
            // ToList forces the enumeration, so any error it raises is thrown inside the lambda
            // that Assert.Throws watches.
            Assert.Throws<ASCrewInvalidCrewFileException>(() => new MCrewCSVAdapter(crewFile).GetAllData().ToList());
        }

        // A change to the file is passed on as DataChanged until the adapter is cleaned.
        [Fact]
        public void FileChangeRaisesDataChanged()
        {
            var adapter = new MCrewCSVAdapter(crewFile);
            var changed = new ManualResetEventSlim();
            adapter.DataChanged += (s, e) => { Assert.Same(adapter, s); changed.Set(); };
            File.AppendAllText(crewFile, "MH3;Maria Holm;ID-9;+45 3333;CA" + Environment.NewLine);
            Assert.True(changed.Wait(TimeSpan.FromSeconds(10)));
            // Cleaning the adapter ends the change notifications for the file.
            adapter.Clean();
        }

        // The account's crew file is checked against the column definition (crew.csc).
        [Fact]
        public void IntegrityCheckComparesTheFileWithItsDefinition()
        {
            string configuration = Path.Combine(installation.SharedPath, "Configuration");
            Directory.CreateDirectory(configuration);
            // The definition holds only the header line, which matches the account's file.
            File.WriteAllText(Path.Combine(configuration, "crew.csc"), Header + Environment.NewLine);
            MCrewCSVAdapter.IntegrityCheck(installation.SharedPath, configuration, installation.Account);

            File.WriteAllLines(crewFile, new[] { Header, "AB1;Anna Berg" });
            // Rows with two fields against the five-column definition make the check throw.
            Assert.Throws<PelroVoException>(() => MCrewCSVAdapter.IntegrityCheck(installation.SharedPath, configuration, installation.Account));
        }

        // Members are equal by their fields; a role without a name takes its type's name.
        [Fact]
        public void CrewEntities()
        {
            var anna = new ECrewMember() { CrewMemberID = "AB1", FullName = "Anna Berg" };
            var other = new ECrewMember();
            // Update copies the fields of the first member, so the two members then compare equal.
            other.Update(anna);
            Assert.True(anna.Equals(other));
            // SearchName joins the ID and the name with no separator.
            Assert.Equal("AB1Anna Berg", anna.SearchName);

            var pilot = new ECrewRole() { Type = CrewType.Pilot, Weight = ASMass.Create<Kilogram>(85) };
            Assert.Equal("Pilot", pilot.Name);
            Assert.Equal("Dummy Crew", new ECrewRole() { Type = CrewType.Dummy }.Name);
            // The pilot with a weight of 85 kg equals a pilot role with no weight, so the weight
            // is not part of equality.
            Assert.Equal(new ECrewRole() { Type = CrewType.Pilot }, pilot);
            Assert.Equal("Additional Crew Member", new ECrewRole() { Type = CrewType.Other }.Name);
        }

        // A flight's crew list gives a member's data by index, "" when there is none.
        [Fact]
        public void CrewListGivesMemberDataByIndex()
        {
            var crew = new List<IECrew> { new ECrew(new ECrewMember() { CrewMemberID = "AB1", FullName = "Anna Berg", GSMNumber = "+45 1111" }, new ECrewRole()) };
            Assert.Equal("AB1", crew.GetCrewMemberId(0));
            Assert.Equal("Anna Berg", crew.GetCrewMemberName(0));
            Assert.Equal("+45 1111", crew.GetCrewMemberGSMNumber(0));
            // An index past the end of the list, or a null list, gives "" rather than throwing.
            Assert.Equal("", crew.GetCrewMemberId(1));
            Assert.Equal("", ((List<IECrew>)null).GetCrewMemberName(0));
        }

        // The crew texts come from the part's resources.
        [Fact]
        public void ErrorsCarryTheResourceTexts()
        {
            var error = Assert.Throws<ASCrewDataNotFoundException>(() => new MCrewCSVAdapter("/no/such/crew.csv"));
            // The not-found message includes the path that was given.
            Assert.Equal("Given crew data file not found at: /no/such/crew.csv", error.Message);
            Assert.Equal("Invalid crew csv usage. 'csvFilePath' cannot be empty or null.", Assert.Throws<ASCrewCSVAdapterException>(() => new MCrewCSVAdapter(" ")).Message);
        }
    }
}
