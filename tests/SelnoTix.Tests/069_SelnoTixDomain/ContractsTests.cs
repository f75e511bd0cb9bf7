/*
 * Checks the static format checks of the ICAO code types and how their instances compare.
 */
using SelnoTix.Domain.ASInterfaces.DependencyInjection;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.DataReload;
using SelnoTix.Domain.DataReloadStrategies;
using SelnoTix.Utility.ASAviationCodes.ICAO;
using Unity;
using Xunit;

namespace SelnoTix.Tests.DomainContracts
{
    public class ContractsTests
    {
        // ICAO codes: format checks are separate from construction; equality
        // ignores case and kind matters.
        [Fact]
        public void IcaoCodesVerifyFormatAndCompareByKindAndText()
        {
            Assert.True(ICAOAirport.VerifyICAOAirportCode("EHAM"));
            Assert.False(ICAOAirport.VerifyICAOAirportCode("EHA1"));
            // A null code fails the check rather than throwing.
            Assert.False(ICAOFir.VerifyICAOFirCode(null));
            Assert.True(ICAOAFTNAddress.VerifyICAOAFTNAddress("EHAMZQZX"));
            Assert.False(ICAOAFTNAddress.VerifyICAOAFTNAddress("7913"));
            // A code that fails the format check can still be constructed, and it keeps its text
            // unchanged.
            Assert.Equal("7913", new ICAOAFTNAddress("7913").ToString());
            Assert.Equal(new ICAOFir("EHAA"), new ICAOFir("ehaa"));
            Assert.False(new ICAOFir("EHAM").Equals(new ICAOAirport("EHAM")));
        }
    }
}
