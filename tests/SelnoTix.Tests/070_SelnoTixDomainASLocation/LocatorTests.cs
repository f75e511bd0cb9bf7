using System;
using System.IO;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASLocation;
using SelnoTix.Domain.ASLocation.Address;
using SelnoTix.Domain.ASLocation.Location;
using SelnoTix.Domain.ASLocation.Location.Derived_Location_types;
using SelnoTix.Domain.ASLocation.Locator;
using SelnoTix.Domain.ASLocation.Locator.GIS_Locators;
using SelnoTix.Domain.ASLocation.Locator.SharedDataLocator;
using SelnoTix.Utility.ASIoUtility;
using Xunit;

namespace SelnoTix.Tests.DomainASLocation
{
    [Collection(Installation.Collection)]
    public class LocatorTests : IDisposable
    {
        private readonly Installation installation = new Installation();

        public void Dispose()
        {
            installation.Dispose();
        }

        private static string PathOf(IAddress address)
        {
            return Assert.IsAssignableFrom<MDirectoryAddress>(address).Path.Replace('\\', Path.DirectorySeparatorChar);
        }

        // A locator dispatches on the kind of location; kinds it does not support, and invalid
        // locations, are refused.
        [Fact]
        public void ResolveLocationDispatchesOnTheLocationKind()
        {
            var locator = new MTaxiLocator();
            Assert.True(locator.SupportsSharedCorporateLocation);
            Assert.False(locator.SupportsGlobalLocation);
            Assert.Equal(installation.AccountPath, PathOf(locator.ResolveLocation(new MSharedCorporateLocation(installation.Account))));
            Assert.Throws<ASLocationNotImplementedException>(() => locator.ResolveLocation(new MGlobalLocation()));
            Assert.Throws<ASLocationException>(() => locator.ResolveLocation(null));

            var specific = new MLocalDirectoryAddress("/somewhere");
            Assert.Same(specific, locator.ResolveLocation(new MSpecificLocation(specific)));
            Assert.NotNull(locator.CurrentDomain);
        }

        // A default location stands for its actual location, which the locator resolves.
        [Fact]
        public void DefaultLocationsResolveThroughTheirActualLocation()
        {
            MDefaultCrewLocation crewForAircraft = MDefaultCrewLocation.CreateAircraftSpecificLocation("B737", installation.Account);
            Assert.True(crewForAircraft.IsDefaultLocation);
            Assert.IsType<MAircraftSpecificSharedLocation>(crewForAircraft.ActualLocation);
            Assert.Equal(Path.Combine(installation.AccountPath, "Assets", "B737"), PathOf(MCrewLocator.Instance.ResolveLocation(crewForAircraft)));
        }

        // A configuration location is resolved as one: the email locator gives the account's email
        // templates folder, as for the email default location.
        [Fact]
        public void ConfigurationLocationResolvesAsAConfigurationLocation()
        {
            var expected = MEmailLocator.Instance.ResolveLocation(MEmailDefaultLocation.Create(installation.Account));
            Assert.Equal(PathOf(expected), PathOf(MEmailLocator.Instance.ResolveLocation(new MConfigurationLocation(installation.Account))));
        }

        // Addresses check their own validity and refuse to give an invalid path.
        [Fact]
        public void AddressesReportTheirValidity()
        {
            Assert.False(new MLocalDirectoryAddress("").IsValid);
            Assert.Throws<ASLocationException>(() => new MLocalDirectoryAddress("").Path);
            Assert.False(new MLocalDirectoryAddress("a\0b").IsValid);
            Assert.True(new MURLDirectoryAddress("http://127.0.0.1/x").IsValid);
            Assert.Equal(@"Software\BraraFen PPS3 System//Settings", new MRegistryAddress("Settings").Path);
        }

        // Company rule files lie in the account's shared folder.
        [Fact]
        public void RuleFileLocatorsGiveTheAccountFolder()
        {
            var location = new MSharedCorporateLocation(installation.Account);
            Assert.Equal(installation.AccountPath, PathOf(new MATCCallsignLocator().ResolveLocation(location)));
            Assert.Equal(installation.AccountPath, PathOf(new MFuelRulesLocator().ResolveLocation(location)));
        }

        // Assets lie in the account's Assets folder, aircraft-specific ones below it.
        [Fact]
        public void AssetLocatorsGiveTheAssetsFolder()
        {
            string assets = Path.Combine(installation.AccountPath, "Assets");
            Assert.Equal(assets, PathOf(AircraftLocator.Instance.ResolveLocation(new MSharedCorporateLocation(installation.Account))));
            Assert.Equal(Path.Combine(assets, "A320"), PathOf(MCrewLocator.Instance.ResolveLocation(new MAircraftSpecificSharedLocation("A320", installation.Account))));
        }

        // The navigation database is the newest data set valid at the departure time; GIS data
        // lie in the account's AirportData folder.
        [Fact]
        public void NavigationLocationGivesTheDataSetValidAtDeparture()
        {
            var address = Assert.IsType<MDatabaseServiceAddress>(AirportDatabaseLocator.Instance.ResolveLocation(new MNAVLocation(new DateTime(2024, 2, 1), installation.Account)));
            Assert.Equal("2401", address.Address.Name);
            address = Assert.IsType<MDatabaseServiceAddress>(AirportDatabaseLocator.Instance.ResolveLocation(new MNAVLocation(new DateTime(2024, 3, 1), installation.Account)));
            Assert.Equal("2402", address.Address.Name);
            Assert.Equal(Path.Combine(installation.AccountPath, "AirportData"), PathOf(MAdditionalAirportInformationLocator.Instance.ResolveLocation(new MSharedCorporateLocation(installation.Account))));
        }

        // Settings live under the registry root; the console program in the program folder.
        [Fact]
        public void SettingsAndProgramLocators()
        {
            var registry = Assert.IsType<MRegistryAddress>(SettingsRegistryLocator.Instance.ResolveLocation(new MCurrentUserLocation()));
            Assert.StartsWith(@"Software\BraraFen PPS3 System//", registry.Path);
            Assert.Throws<ASLocationNotImplementedException>(() => SettingsRegistryLocator.Instance.ResolveLocation(new MGlobalLocation()));

            var program = Assert.IsType<MPPSProgramAddress>(PPSProgramLocator.Instance.ResolveLocation(new MPPSProgramLocation()));
            Assert.EndsWith("PPS Console", program.Path);
        }

        // A command-handler group names the assembly and the factory type to load.
        [Fact]
        public void CommandHandlerLocationGivesAssemblyAndFactory()
        {
            var address = Assert.IsType<MAssemblySingletonAddress>(MCommandHandlerLocator.Instance.ResolveLocation(new MCommandHandlerLocation(installation.Account, "Flight")));
            Assert.Equal("EFlightCommandHandlerFactory", address.FactoryTypeName);
            Assert.Null(MCommandHandlerLocator.Instance.ResolveLocation(new MGlobalLocation()));
        }
    }
}
