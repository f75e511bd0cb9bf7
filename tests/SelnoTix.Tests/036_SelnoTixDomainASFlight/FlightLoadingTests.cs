/*
 * Loads flights for an installed user through MFlightFLTLoader and checks the licence validator,
 * each test inside an InstalledFlight that is disposed at its end. The FLT text is a set of
 * semicolon-separated key and value lines joined with LF. FLTFileReader reads it before
 * validation, and the result's error code names the step where the load stopped.
 */
using System.Linq;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.FlightSpecificationErrorHandling;
using SelnoTix.Domain.ASFlight.Mediator;
using SelnoTix.Tests.DomainASLocation;
using VB.SelnoTix.LegacyFoundation.ASFLTFileFoundation;
using Xunit;

namespace SelnoTix.Tests.DomainASFlight
{
    /// <summary>
    /// An FLT file (037) loaded into a flight of an installed user.
    /// </summary>
    [Collection(Installation.Collection)]
    public class FlightLoadingTests
    {
        [Fact]
        public void AnFltFileBecomesAFlightOfTheAccount()
        {
            using (var installed = new InstalledFlight())
            {
                installed.Aircraft();
                // A callsign file with only its header row gives the loader a file to read but no
                // rows in it.
                installed.WriteAccountFile("callsign.csv", "FLTNO;CALLSIGN;DAYS;FROM;TO;ADEP;COMMENT");
                var flt = new FLTFileReader().GetFLTFileFromString(string.Join("\n",
                    "DEP;EDDF", "DEST;EDDM", "DOF;20240301", "STD;1200", "ACFT;B737", "ACFTCONFIG;1", "CRUISEPROFILE;2", "FLT;SK123"));
                var result = new MFlightFLTLoader(installed.Installation.User).ValidateFLTFile(flt, "Crew Briefing", out EFlightSpecification flight);
                // Time, airports (NAV2), aircraft (the account's AC6 file), flight level, configuration and the cruise
                // profile (2 of the type) are set; the load stops at the fuel policy, which the account has no file for.
                Assert.Equal(FlightSpecificationErrorCode.ErrorInitializingFuelAndFuelPolicy, result.ErrorCode);
            }
        }
    

        [Fact]
        public void TheLicenceCheckOfAFlightRefusesAnUnlicensedUser()
        {
            using (var installed = new InstalledFlight())
            {
                var flight = installed.Flight();
                flight.AircraftState = installed.Aircraft().CreateStateObject();
                flight.SetFlightLevel(350, SelnoTix.Domain.ASInterfaces.Enums.EFlightLevelSource.ByUserSelection);
                // The flight must first pass its own validation, so the exception below comes from
                // the licence check and not from an incomplete flight.
                Assert.True(flight.IsValid, flight.GetValidationError());
                var refused = Assert.Throws<SelnoTix.Domain.Configurations.Exceptions.ASLicenseException>(
                    () => new SelnoTix.Domain.ASFlight.Entity.FlightLicense_Validation.EFlightLicenseValidator().ValidateFlightSpecification(flight));
                // The message names the departure airport as the one in the unlicensed area.
                Assert.Equal("Airport 'EDDF' is within an unlicensed area for this user.", refused.Message);
            }
        }

        [Fact]
        public void AnFltFileWithATooShortDepartureTimeIsRefusedWithTheTimeError()
        {
            using (var installed = new InstalledFlight())
            {
                installed.Aircraft();
                installed.WriteAccountFile("callsign.csv", "FLTNO;CALLSIGN;DAYS;FROM;TO;ADEP;COMMENT");
                // Differs from the first test only in STD, which has two digits instead of four,
                // so the load stops while reading the departure time.
                var flt = new FLTFileReader().GetFLTFileFromString(string.Join("\n",
                    "DEP;EDDF", "DEST;EDDM", "DOF;20240301", "STD;12", "ACFT;B737", "ACFTCONFIG;1", "CRUISEPROFILE;2", "FLT;SK123"));
                var result = new MFlightFLTLoader(installed.Installation.User).ValidateFLTFile(flt, "Crew Briefing", out EFlightSpecification flight);
                Assert.True(result.ErrorOccurred);
                Assert.Equal(FlightSpecificationErrorCode.ErrorReadingFLTSTD, result.ErrorCode);
            }
        }
    }
}
